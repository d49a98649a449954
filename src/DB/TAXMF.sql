create table if not exists TAXMF (
    ZDATE integer not null default 0
);
