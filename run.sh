#!/usr/bin/env bash
# Brings up what DBSelector needs on this machine (MariaDB, the ODBC data sources and the
# stand-ins from stubs/), then builds and runs all tests (bash run.sh test) or starts the
# program (bash run.sh start). What already runs is left running.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# The program's public-IP page is reached through the stand-in; restore and build go without it.
proxy=http://127.0.0.1:8088

services() {
    pgrep -x mariadbd >/dev/null || service mariadb start >/dev/null
    mysql -e "CREATE DATABASE IF NOT EXISTS MelvaLor;
        CREATE USER IF NOT EXISTS 'sa'@'localhost' IDENTIFIED BY 'TCInstall';
        GRANT ALL ON *.* TO 'sa'@'localhost';"
    mkdir -p /var/lib/melvalor
    # The product's tables in both databases, from the script that Create Database runs.
    schema=$(sed -e '/CREATE DATABASE/,/^GO/d' -e 's/^GO/;/' DBSelector/MelvaLor.sql)
    mysql MelvaLor -e "SHOW TABLES LIKE 'Location'" | grep -q . || mysql MelvaLor <<< "$schema"
    python3 -c 'import sqlite3, sys
db = sqlite3.connect("/var/lib/melvalor/MelvaLor.sqlite")
row = db.execute("SELECT sql FROM sqlite_master WHERE name = ?", ("Location",)).fetchone()
if not row or row[0] not in sys.argv[1]:  # missing, or made by an older script: made anew
    db.executescript("DROP TABLE IF EXISTS Location; DROP TABLE IF EXISTS SystemOptions;" + sys.argv[1])' "$schema"
    odbcinst -i -s -l -r >/dev/null <<'DSN'
[MelvaLorMySQL]
Driver=MariaDB Unicode
Server=localhost
Database=MelvaLor
User=sa
Password=TCInstall

[MelvaLorSQLite]
Driver=SQLite3
Database=/var/lib/melvalor/MelvaLor.sqlite
DSN
    pgrep -f stubs/sqlserver.py >/dev/null || (setsid python3 stubs/sqlserver.py >/dev/null 2>&1 &)
    pgrep -f stubs/publicip.py >/dev/null || (setsid python3 stubs/publicip.py >/dev/null 2>&1 &)
}

services
case "${1:-}" in
    test)
        # The tests save settings in a registry of their own, not in this machine's.
        dotnet build DBSelector.slnx -v q -nologo
        http_proxy=$proxy MONO_REGISTRY_PATH=$(mktemp -d) timeout 1500 xvfb-run -a dotnet test DBSelector.slnx --no-build
        ;;
    start)
        # An installer's step: the common data folder that Create Database copies the scripts to.
        mkdir -p /usr/share/CyviNia/MelvaLor
        dotnet build DBSelector.slnx -v q -nologo
        if [ -n "${DISPLAY:-}" ]; then x=(); else x=(xvfb-run -a); fi
        http_proxy=$proxy "${x[@]}" mono DBSelector/bin/Debug/net48/DBSelector.exe
        ;;
    *)
        echo "usage: bash run.sh test|start" >&2
        exit 2
        ;;
esac
