create table if not exists SYOHN_H (
    HATDATE integer not null default 0,
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    CD bigint not null default 0,
    primary key (KAISYA, TENPO, CD)
);
