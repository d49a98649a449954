-- POS への配信待ち（送ったら消す）
create table if not exists SFSCKEY (
    KAISYA integer not null default 0,
    TENPO integer not null default 0,
    PATTERN integer not null default 0,
    PAGE integer not null default 0,
    KEY_NO integer not null default 0,
    KEY_TYPE integer not null default 0,
    KEY_CD bigint not null default 0,
    KEY_VALUE numeric not null default 0,
    BACKCOLOR varchar(200) not null default '',
    FORECOLOR varchar(200) not null default '',
    PRISET1 varchar(200) not null default '',
    PRISET2 varchar(200) not null default '',
    PGMID varchar(200) not null default ''
);
