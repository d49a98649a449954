-- POS への配信待ち（送ったら消す）
create table if not exists SMIXMT (
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    CD integer not null default 0,
    DELFLAG integer not null default 0,
    STRDATE integer not null default 0,
    ENDDATE integer not null default 0,
    STRTIME integer not null default 0,
    ENDTIME integer not null default 0,
    KOSU1 integer not null default 0,
    KIN1 numeric not null default 0,
    KOSU2 integer not null default 0,
    KIN2 numeric not null default 0,
    KOSU3 integer not null default 0,
    KIN3 numeric not null default 0,
    NM varchar(200) not null default '',
    PGMID varchar(200) not null default ''
);
