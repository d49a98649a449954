-- POS への配信待ち（送ったら消す）
create table if not exists SBUNRI (
    KAISYA integer not null default 0,
    CD integer not null default 0,
    DELFLAG integer not null default 0,
    NM varchar(200) not null default '',
    PGMID varchar(200) not null default ''
);
