#!/bin/sh
# Creates the data files of both products from the shipped schema (sqlite3) in an application folder:
# <app>/db/*.mdb (fax side), <app>/web/data/fluidcfg.mdb, fluidlog.mdb and its empty template fluidlogempty.mdb.
# A file that already exists is left as it is.
set -eu
[ $# -eq 1 ] || { echo "usage: $0 <appfolder>" >&2; exit 2; }
src=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "$1/db" "$1/web/data"
app=$(cd "$1" && pwd)
make() { [ -e "$2" ] || sqlite3 "$2" < "$1"; }
for f in config faxlog process sendmail receivemail scanfolderlog; do
  make "$src/003_FlShared/db/$f.sql" "$app/db/$f.mdb"
done
make "$src/003_FlShared/db/sendmail.sql" "$app/db/queue.mdb"
make "$src/013_ZaltaVo/data/fluidlog.sql" "$app/web/data/fluidlog.mdb"
make "$src/013_ZaltaVo/data/fluidlog.sql" "$app/web/data/fluidlogempty.mdb"
if [ ! -e "$app/web/data/fluidcfg.mdb" ]; then
  make "$src/013_ZaltaVo/data/fluidcfg.sql" "$app/web/data/fluidcfg.mdb"
  # The SMS log store is the Access file beside it, as the SMS installer records it.
  log=$(printf '%s' "$app/web/data/fluidlog.mdb" | sed "s/'/''/g")
  sqlite3 "$app/web/data/fluidcfg.mdb" "INSERT INTO fl_dbserver (server, dbtype, authtype, backup_days) VALUES ('$log', 1, 0, 0);"
fi
