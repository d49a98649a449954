create table if not exists SNAME (
    KAISYA integer not null default 0,
    MAIN integer not null default 0,
    SUB bigint not null default 0,
    NM varchar(200) not null default '',
    NM2 varchar(200) not null default '',
    VALUE1 numeric(15,3) not null default 0,
    VALUE2 numeric(15,3) not null default 0,
    VALUE3 numeric(15,3) not null default 0,
    primary key (KAISYA, MAIN, SUB)
);
