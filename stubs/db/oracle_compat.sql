-- スタブ：Oracle 互換の SQL（与えられた SQL をそのまま PostgreSQL で動かすため）
create or replace function NVL(numeric, numeric) returns numeric language sql immutable as 'select coalesce($1, $2)';
create or replace function NVL(text, text) returns text language sql immutable as 'select coalesce($1, $2)';
create or replace view TAB as
    select upper(table_name)::varchar as TNAME, 'TABLE'::varchar as TABTYPE
    from information_schema.tables where table_schema = current_schema();
create sequence if not exists LABELSEQ_999;
