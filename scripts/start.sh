#!/bin/bash
# Starts the stand-ins (SQL Server, licence service, Azurite; install.sh sets up the PDF printer) and then Imprint,
# or the library example with "start.sh example". Everything runs from the working folder run/.
cd "$(dirname "$0")/.."
ROOT=$PWD
bash scripts/install.sh || exit 1
for p in ObnoRo/ObnoRo.vbproj examples/LibraryExample/LibraryExample.vbproj; do dotnet build $p -nologo -v q || exit 1; done
RUN=${IMPRINT_RUN:-$ROOT/run}
DB=${IMPRINT_DB:-VMFG}
PW=${IMPRINT_SYSADM_PASSWORD:-sysadm}
mkdir -p "$RUN/sqldata" "$RUN/azurite"
up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
pids=()
trap 'kill "${pids[@]}" 2>/dev/null' EXIT
[ -f "$RUN/sqldata/$DB.db" ] || python3 stubs/sqlserver/create_db.py "$RUN/sqldata" "$DB" --sample || exit 1
up 1433 || { python3 stubs/sqlserver/tds_server.py --data "$RUN/sqldata" --password "$PW" >"$RUN/sqlserver.log" 2>&1 & pids+=($!); }
up 8731 || { python3 stubs/licence/licence_server.py >"$RUN/licence.log" 2>&1 & pids+=($!); }
if ! up 10000; then
  bash stubs/azurite/start.sh "$RUN/azurite" || exit 1
  pids+=($(cat "$RUN/azurite/azurite-blob.pid"))
fi
for c in mainapp-updates trial-addons reveal-dashboards; do python3 stubs/azurite/put_blob.py $c >/dev/null; done
for i in $(seq 50); do up 1433 && up 8731 && break; sleep 0.2; done
export LANG=en_US.UTF-8 MONO_IOMAP=all PATH="$ROOT/stubs/xdg-open:$PATH" OPENER_LOG="$RUN/opened.log" OUTLOOK_OUTBOX="$RUN/outbox"
cd "$RUN"
if [ "$1" = example ]; then EXE=$ROOT/examples/LibraryExample/bin/Debug/net48/LibraryExample.exe
else EXE=$ROOT/ObnoRo/bin/Debug/net48/ObnoRo.exe; fi
# Under Xvfb a window manager gives the windows their title bars (close, move).
if [ -n "$DISPLAY" ]; then mono "$EXE"; else xvfb-run -a -s "-screen 0 1600x1000x24" sh -c 'openbox & exec mono "$0"' "$EXE"; fi
