-- POS への配信待ち（送ったら消す）
create table if not exists SSNAME (
    KAISYA integer not null default 0,
    MAIN integer not null default 0,
    SUB bigint not null default 0,
    DELFLAG integer not null default 0,
    VALUE1 numeric not null default 0,
    VALUE2 numeric not null default 0,
    NM varchar(200) not null default '',
    KANA varchar(200) not null default '',
    PGMID varchar(200) not null default ''
);
