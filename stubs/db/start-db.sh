#!/bin/bash
# スタブ：Oracle の代わりの PostgreSQL を用意する（何度走らせてもよい）。
# 127.0.0.1 で動いていなければクラスターを起こし、共通設定の接続文字列にある役割と DB を作り、
# Oracle 互換 SQL と src/DB/ の表を入れる。引数で DB 名を変えられる（テスト用）。
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
conn=$(sed -n 's:.*<Xmlオラクル>\(.*\)</Xmlオラクル>.*:\1:p' "$root/src/INI/共通設定.xml")
get() { echo "$conn" | tr ';' '\n' | sed -n "s/^$1=//p"; }
port=$(get Port); user=$(get Username); pass=$(get Password); db=${1:-$(get Database)}
asdb() { runuser -u postgres -- "$@"; }
if ! pg_isready -q -h 127.0.0.1 -p "$port"; then
    ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
    if ! pg_lsclusters -h | grep -q .; then pg_createcluster "$ver" main -p "$port"; fi
    read -r cver cname _ < <(pg_lsclusters -h | head -1)
    pg_ctlcluster "$cver" "$cname" start || true
    for _ in $(seq 30); do pg_isready -q -h 127.0.0.1 -p "$port" && break; sleep 1; done
fi
psqlq() { asdb psql -p "$port" -v ON_ERROR_STOP=1 -qtA "$@"; }
[ "$(psqlq -c "select 1 from pg_roles where rolname='$user'")" = 1 ] || psqlq -c "create role $user login password '$pass'"
[ "$(psqlq -c "select 1 from pg_database where datname='$db'")" = 1 ] || psqlq -c "create database $db owner $user"
export PGPASSWORD=$pass PGOPTIONS="-c client_min_messages=warning"
for f in "$here/oracle_compat.sql" "$root"/src/DB/*.sql; do
    psql -h 127.0.0.1 -p "$port" -U "$user" -d "$db" -v ON_ERROR_STOP=1 -q -f "$f" >/dev/null
done
echo "database $db ready on 127.0.0.1:$port"
