create table if not exists EIGYO (
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    YMD integer not null default 0,
    YOUBI varchar(200) not null default '',
    TENKICD1 integer not null default 0,
    SETDATE integer not null default 0,
    HENDATE integer not null default 0,
    KOSDATE integer not null default 0,
    KOSTIME integer not null default 0,
    TNMTNO integer not null default 0,
    PGMID varchar(200) not null default '',
    primary key (KAISYA, TENPO, YMD)
);
