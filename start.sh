#!/usr/bin/env bash
# Starts Program here: the SQL Server stand-in, a head-office instance (WcfMode=END) and a store instance
# (WcfMode=LOCAL), each under mono-service in its own folder laid out as the code reads it.
#   ./start.sh [run-folder]        build what is needed and start (run folder default /tmp/program-run)
#   ./start.sh stop [run-folder]   stop the processes a start in that run folder began
# The SQL Server stand-in listens on 127.0.0.1:$SQLPORT (default 14330, as the setup files say; another port is
# written into the instances' Setup.Ini when they are first laid out).
# mono-service sets ApplicationBase to the current folder without a trailing "/": AppBase & "\Setup.Ini" is
# <run>/<name>/Setup.Ini, while AppBase & "Setup\" is the sibling folder <run>/<name>Setup/ (so are Data, Log,
# Update, XsData ...); <run>/<name>/Setup is a link to <run>/<name>Setup/. The setup files are
# 001_MWCFhostService/src/Setup/{HeadOffice,Store}: Setup.Ini goes into <run>/<name>/, each subfolder X into
# <run>/<name>X/. Files already in a run folder are kept.
set -eu
cd "$(dirname "$0")"
if [ "${1:-}" = stop ]; then
  run=${2:-/tmp/program-run}
  for p in "$run"/*.pid; do [ -e "$p" ] || continue; kill "$(cat "$p")" 2>/dev/null || true; rm -f "$p"; done
  exit 0
fi
run=${1:-/tmp/program-run}
sqlport=${SQLPORT:-14330}
mkdir -p "$run/sql" stubs/SMScaleAPI/bin
gcc -shared -fPIC -o stubs/SMScaleAPI/bin/libSMScaleAPI.so stubs/SMScaleAPI/SMScaleAPI.c -ldl
dotnet build 001_MWCFhostService/src/MWCFhostService.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SqlServerStandIn/SqlServerStandIn.vbproj -nologo -v q -clp:ErrorsOnly
sql=stubs/SqlServerStandIn/bin/Debug/SqlServerStandIn.exe
for db in headoffice store; do
  [ -e "$run/sql/$db.db" ] || mono $sql --load "$run/sql" $db 002_WcfCodsV2/src/Database/Schema.sql
done
mono $sql $sqlport "$run/sql" > "$run/sql.out" 2>&1 & echo $! > "$run/sql.pid"
export MONO_IOMAP=all
instance() { # <name> <setup folder>
  mkdir -p "$run/$1"
  cp -r 001_MWCFhostService/src/bin/Debug/. "$run/$1/"
  [ -e "$run/$1/Setup.Ini" ] || sed "s/127.0.0.1,14330/127.0.0.1,$sqlport/" "$2/Setup.Ini" > "$run/$1/Setup.Ini"
  for d in "$2"/*/; do [ -d "$d" ] || continue; d=$(basename "$d"); mkdir -p "$run/$1$d"; cp -rn "$2/$d/." "$run/$1$d/"; done
  mkdir -p "$run/${1}Setup"; ln -sfn "${1}Setup" "$run/${1}setup"  # the code says Setup\ and setup\ (Dog.Ini): one folder
  # 008 GetMarkServer reads ApplicationBase & "/Setup/ParaSetup.ini": the same folder, and (Mono here maps no case)
  # the same file as ParaSetup.Ini
  ln -sfn "../${1}Setup" "$run/$1/Setup"; ln -sfn ParaSetup.Ini "$run/${1}Setup/ParaSetup.ini"
  mkdir -p "$run/${1}Windows"  # %windir% (Microcode.Ini goes into %windir%\Microcode)
  (cd "$run/$1" && windir="$run/${1}Windows" exec mono-service --no-daemon -l:"$run/$1.lock" MWCFhostService.exe > "$run/$1.out" 2>&1) &
  echo $! > "$run/$1.pid"
}
instance ho 001_MWCFhostService/src/Setup/HeadOffice
instance store 001_MWCFhostService/src/Setup/Store
echo "started in $run: head office $run/ho (log $run/hoLog/), store $run/store (log $run/storeLog/); stop: $0 stop $run"
