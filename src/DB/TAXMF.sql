create table if not exists TAXMF (
    ZDATE integer not null default 0,
    KAISYA integer not null default 0,
    CD integer not null default 0,
    RITU1 numeric(15,3) not null default 0,
    RITU2 numeric(15,3) not null default 0,
    primary key (KAISYA, CD)
);
