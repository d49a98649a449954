create table if not exists HACYT (
    KAISYA integer not null default 0,
    DENP integer not null default 0,
    KUBN integer not null default 0,
    SIIRE integer not null default 0,
    S_DATE integer not null default 0,
    TENPO integer not null default 0,
    primary key (KAISYA, S_DATE, TENPO, KUBN, SIIRE, DENP)
);
