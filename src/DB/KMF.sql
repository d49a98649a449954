create table if not exists KMF (
    KAISYA integer not null default 0,
    MARR integer not null default 0,
    NYUKAI integer not null default 0,
    POINT integer not null default 0,
    TENPO integer not null default 0,
    TNMTNO integer not null default 0,
    CCD bigint not null default 0,
    CD bigint not null default 0,
    KANA varchar(200) not null default '',
    NM varchar(200) not null default '',
    PGMID varchar(200) not null default '',
    primary key (KAISYA, CD)
);
