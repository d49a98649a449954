create table if not exists SIIRE (
    CD integer not null default 0,
    HAHOU integer not null default 0,
    HAKUBN integer not null default 0,
    KAISYA integer not null default 0,
    SOUGAKU integer not null default 0,
    TAXCOMP integer not null default 0,
    TAXKUBN integer not null default 0,
    NM varchar(200) not null default '',
    NCYCLE1 integer not null default 0,
    NCYCLE2 integer not null default 0,
    NCYCLE3 integer not null default 0,
    NCYCLE4 integer not null default 0,
    NCYCLE5 integer not null default 0,
    NCYCLE6 integer not null default 0,
    NCYCLE7 integer not null default 0,
    primary key (KAISYA, CD)
);
