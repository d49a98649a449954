-- POS への配信待ち（送ったら消す）
create table if not exists STOKBI (
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    JAN bigint not null default 0,
    CD bigint not null default 0,
    DELFLAG integer not null default 0,
    STRDATE integer not null default 0,
    ENDDATE integer not null default 0,
    STRTIME integer not null default 0,
    ENDTIME integer not null default 0,
    UKIN numeric not null default 0,
    DKIN numeric not null default 0,
    MIX integer not null default 0,
    PGMID varchar(200) not null default ''
);
