#!/usr/bin/env bash
# Sourced by start.sh and test.sh: brings up what the program needs on this machine. PostgreSQL with
# db/ loaded (database $OA_DB), the SQL Server stand-in on 127.0.0.1:$OA_PORT, the WinRAR key in Mono's
# registry, and the folders the settings name (under $OA_FOLDER).
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
OA_DB=${OA_DB:-outlookattachment}
OA_PORT=${OA_PORT:-14330}
OA_FOLDER=${OA_FOLDER:-$HOME/.outlookattachment/}
export MONO_IOMAP=all USERNAME=${USERNAME:-$(id -un)}

dotnet build "$ROOT/OutlookAttachment.slnx" -v q -nologo -clp:ErrorsOnly || return 1
"$ROOT/stubs/pdftools/build.sh" || return 1

# PostgreSQL, and the database with its schema and reference rows.
pg_lsclusters -h | grep -q online || pg_ctlcluster "$(pg_lsclusters -h | awk 'NR==1{print $1}')" main start || return 1
psql_admin() { su postgres -c "psql -v ON_ERROR_STOP=1 -q $*"; }
psql_owner() { PGPASSWORD=outlookattachment psql -h 127.0.0.1 -U outlookattachment -d "$OA_DB" -v ON_ERROR_STOP=1 -q "$@"; }
psql_admin "-tc \"SELECT 1 FROM pg_roles WHERE rolname = 'outlookattachment'\"" | grep -q 1 ||
    psql_admin "-c \"CREATE ROLE outlookattachment LOGIN PASSWORD 'outlookattachment'\""
[ "${OA_FRESH_DB:-}" = 1 ] && psql_admin "-c 'DROP DATABASE IF EXISTS $OA_DB WITH (FORCE)'"
if ! psql_admin "-tc \"SELECT 1 FROM pg_database WHERE datname = '$OA_DB'\"" | grep -q 1; then
    psql_admin "-c \"CREATE DATABASE $OA_DB OWNER outlookattachment\"" &&
    psql_admin "-c \"ALTER DATABASE $OA_DB SET search_path = dbo, public\"" &&
    psql_owner -f "$ROOT/db/schema.sql" || return 1
fi
psql_owner -v folder="$OA_FOLDER" -v jar="$ROOT/stubs/pdftools/bin/pdftools.jar" -f "$ROOT/db/data.sql" || return 1
# UnRAR starts WinRAR in the folder <AttachmentPath>\, which Windows reads as <AttachmentPath>; here
# "\" is a name, so that folder is made inside it.
mkdir -p "$OA_FOLDER/Mail/\\" "$OA_FOLDER/Split" "$OA_FOLDER/View/Attachments"

# The SQL Server stand-in.
if ! (exec 3<>/dev/tcp/127.0.0.1/$OA_PORT) 2>/dev/null; then
    dotnet "$ROOT/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$OA_PORT" \
        "Host=127.0.0.1;Username=outlookattachment;Password=outlookattachment;Database=$OA_DB;Pooling=false" > /tmp/sqlserver-stand-in-$OA_PORT.log 2>&1 &
    for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$OA_PORT) 2>/dev/null && break; sleep 0.2; done
fi

# WinRAR's key, in the form UnRAR cuts the program's path out of.
csharp -e "Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(@\"WinRAR\\Shell\\Open\\Command\").SetValue(\"\", \"\\\"$ROOT/stubs/winrar\\\" \\\"%1\\\"\");" || return 1

# A display: Xvfb where there is none.
if [ -z "${DISPLAY:-}" ]; then
    Xvfb :97 -screen 0 1400x1000x24 >/dev/null 2>&1 &
    export DISPLAY=:97
    sleep 1
fi
