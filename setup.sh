#!/usr/bin/env bash
# Installs what the project needs on a Debian machine, builds and registers the ODBC stand-in for the
# Excel and Access drivers, and makes the sample workbook. Run as root; safe to run again.
set -euo pipefail
cd "$(dirname "$0")"

export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-complete unixodbc unixodbc-dev odbcinst libsqliteodbc sqlite3 \
    xvfb xauth gcc > /dev/null

# The ODBC stand-in: one small library in front of the SQLite ODBC driver (stubs/odbc).
sqlite_driver=$(readlink -f "$(dpkg -L libsqliteodbc | grep '/libsqlite3odbc\.so$')")
standin=/usr/local/lib/odbc-standin/libodbcstandin.so
mkdir -p "$(dirname "$standin")"
gcc -shared -fPIC -O2 -Wall -o "$standin" stubs/odbc/odbc_standin.c \
    -DSQLITE_DRIVER="\"$sqlite_driver\"" -Wl,--no-as-needed "$sqlite_driver" -Wl,-rpath,"$(dirname "$sqlite_driver")" -ldl
for name in "Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)" "Microsoft Access Driver (*.mdb, *.accdb)"; do
    printf '[%s]\nDescription=Stand-in: the SQLite ODBC driver\nDriver=%s\n' "$name" "$standin" |
        odbcinst -i -d -r > /dev/null
done

# The sample: a copy of the library and a workbook made from its SQL script.
rm -rf examples/sample/work
mkdir -p examples/sample/work
cp examples/sample/library.xml examples/sample/work/library.xml
sqlite3 examples/sample/work/parts.xlsx < examples/sample/workbook.sql
