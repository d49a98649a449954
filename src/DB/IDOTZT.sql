create table if not exists IDOTZT (
    ATEN integer not null default 0,
    DDATE integer not null default 0,
    DENP integer not null default 0,
    KAISYA integer not null default 0,
    KUBN integer not null default 0,
    S_DATE integer not null default 0,
    TENPO integer not null default 0,
    TANTO bigint not null default 0,
    TNMTNO integer not null default 0,
    PGMID varchar(200) not null default '',
    primary key (KAISYA, TENPO, DENP)
);
