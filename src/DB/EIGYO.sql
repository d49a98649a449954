create table if not exists EIGYO (
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    TNMTNO integer not null default 0,
    YMD integer not null default 0,
    PGMID varchar(200) not null default '',
    YOUBI varchar(200) not null default ''
);
