#!/usr/bin/env bash
# Installs the stand-ins in stubs/ on this machine (needs root, after the Debian packages of .ci/run):
# the Visual FoxPro ODBC driver stand-in, registered in unixODBC; the user32.dll stand-in;
# the registry keys that the office suites' installers would create (under Mono a key of
# HKEY_CLASSES_ROOT is a folder of /etc/mono/registry/ClassesRoot).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
odbcdir=/usr/lib/$(gcc -print-multiarch)/odbc
gcc -shared -fPIC -O2 -o /usr/local/lib/vfpodbc.so "$here/vfpodbc/vfpodbc.c" \
    -DSQLITE_ODBC="\"$odbcdir/libsqlite3odbc.so\"" -Wl,--no-as-needed,-rpath,"$odbcdir" "$odbcdir/libsqlite3odbc.so" -ldl
gcc -shared -fPIC -O2 -o /usr/local/lib/libuser32stub.so "$here/user32/user32.c"
ldconfig
printf '[Microsoft Visual FoxPro Driver]\nDescription=Visual FoxPro stand-in on SQLite\nDriver=/usr/local/lib/vfpodbc.so\n' > /tmp/vfpodbc.ini
odbcinst -i -d -r < /tmp/vfpodbc.ini > /dev/null
for key in Word.Application Excel.Application Powerpoint.Application Publisher.Application OpenOffice.Doc OpenOffice.Xls; do
    mkdir -p "/etc/mono/registry/ClassesRoot/${key,,}"
done
