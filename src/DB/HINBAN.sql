create table if not exists HINBAN (
    KAISYA integer not null default 0,
    MAKER integer not null default 0,
    HINBAN varchar(200) not null default '',
    NM varchar(200) not null default '',
    primary key (KAISYA, MAKER, HINBAN)
);
