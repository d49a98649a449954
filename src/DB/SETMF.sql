create table if not exists SETMF (
    DKIN numeric(15,3) not null default 0,
    DKINS numeric(15,3) not null default 0,
    KOSU numeric(15,3) not null default 0,
    UKIN numeric(15,3) not null default 0,
    UKINS numeric(15,3) not null default 0,
    GYO integer not null default 0,
    JAN bigint not null default 0,
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    CD bigint not null default 0,
    primary key (KAISYA, TENPO, CD, GYO)
);
