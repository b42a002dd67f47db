#!/bin/bash
# Stand-in for installing MYOB and its ODBC driver, which cannot be had here: builds the
# stand-in driver (myobodbc.c), registers it with unixODBC as "MYOB ODBC", and builds the
# company file from company.sql (replacing any earlier one).
# Needs the Debian packages gcc, unixodbc, unixodbc-dev, libsqliteodbc and sqlite3.
# Usage: bash stubs/myob/setup.sh [company file]   (default: run/myob/company.myo in the repo)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
company=${1:-$here/../../run/myob/company.myo}
driver_name="MYOB ODBC"
driver_lib=/usr/local/lib/odbc/libmyobodbc.so
sqlite_dir=/usr/lib/$(gcc -print-multiarch)/odbc

mkdir -p "$(dirname "$driver_lib")"
gcc -shared -fPIC -O2 -Wall -o "$driver_lib.tmp" "$here/myobodbc.c" \
    -Wl,--no-as-needed -L"$sqlite_dir" -l:libsqlite3odbc.so -Wl,-rpath,"$sqlite_dir"
mv -f "$driver_lib.tmp" "$driver_lib"

# Registered afresh each time, so the entry stays the same however often this runs.
odbcinst -u -d -n "$driver_name" >/dev/null 2>&1 || true
printf '[%s]\nDescription=MYOB ODBC stand-in (SQLite)\nDriver=%s\n' "$driver_name" "$driver_lib" \
    | odbcinst -i -d -r >/dev/null

mkdir -p "$(dirname "$company")"
rm -f "$company.tmp"
sqlite3 -bail "$company.tmp" < "$here/company.sql"
mv -f "$company.tmp" "$company"
echo "driver \"$driver_name\" -> $driver_lib; company file $(cd "$(dirname "$company")" && pwd)/$(basename "$company")"
