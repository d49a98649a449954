create table if not exists BUMON (
    GENKARITU numeric(15,3) not null default 0,
    CD integer not null default 0,
    GRUP integer not null default 0,
    IKUBN integer not null default 0,
    KAISYA integer not null default 0,
    PBAISU integer not null default 0,
    SIRTAX integer not null default 0,
    SIZEKUBN integer not null default 0,
    TAXNO integer not null default 0,
    URITAX integer not null default 0,
    KANA varchar(200) not null default '',
    NM varchar(200) not null default '',
    primary key (KAISYA, CD)
);
