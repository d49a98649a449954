create table if not exists MAKER (
    KAISYA integer not null default 0,
    CD integer not null default 0,
    NM varchar(200) not null default '',
    primary key (KAISYA, CD)
);
