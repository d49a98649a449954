create table if not exists TNATZT (
    DENP integer not null default 0,
    HTNO integer not null default 0,
    KAISYA integer not null default 0,
    KUBN integer not null default 0,
    TENPO integer not null default 0
);
