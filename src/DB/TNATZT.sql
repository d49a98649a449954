create table if not exists TNATZT (
    DENP integer not null default 0,
    HTNO integer not null default 0,
    KAISYA integer not null default 0,
    KUBN integer not null default 0,
    TENPO integer not null default 0,
    TNMTNO integer not null default 0,
    TANTO bigint not null default 0,
    PGMID varchar(200) not null default '',
    primary key (KAISYA, TENPO, HTNO, KUBN, DENP)
);
