create table if not exists SYSTM (
    KAISYA integer not null primary key,
    HASU integer not null default 0,
    SIDENGYO integer not null default 0,
    IDDENGYO integer not null default 0,
    TADENGYO integer not null default 0,
    S_TIME integer not null default 0,
    JANALDIR varchar(200) not null default ''
);
insert into SYSTM (KAISYA, HASU, SIDENGYO, IDDENGYO, TADENGYO, S_TIME, JANALDIR)
    values (1, 0, 100, 100, 100, 0, '/var/tmp/MT0103B/Janal') on conflict do nothing;
