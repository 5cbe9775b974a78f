#!/usr/bin/env bash
# Installs what ELRITOR needs on Debian, builds it, runs its tests and starts its programs. Mono from
# Debian's packages runs both programs (the interface under Xvfb when there is no display), and the
# stand-ins in stubs/ take the place of SQL Server and the Windows service control manager.
#
#   ./elritor.sh test        install, build, and run every test on a fresh database
#   ./elritor.sh interface   start DRAREBEX-SELLEVEL.exe (and the database stand-in if it isn't running)
#   ./elritor.sh service     start the ELRITOR_FileCreate service under mono-service
#   ./elritor.sh database    run the SQL Server stand-in on localhost:1433 with the data in data/
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
bin=$root/bin
sqlserver=$root/stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll
# The interface's test build puts the xunit console runner beside its tests.
runner=$root/ELRITOR/tests/bin/Debug/net48/xunit.console.exe
# The programs' EventLog entries land as files under eventlog/.
export MONO_EVENTLOG_TYPE=local:$root/eventlog

install() {
  local missing=()
  command -v mono >/dev/null || missing+=(mono-complete)
  command -v mono-service >/dev/null || missing+=(mono-4.0-service)
  command -v xvfb-run >/dev/null || missing+=(xvfb xauth)
  if [ ${#missing[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends "${missing[@]}"
  fi
}

build() {
  install
  for project in ELRITOR/src/ELRITOR.vbproj ELRITOR_FileCreate/src/ELRITOR_FileCreate.csproj stubs/SqlServer/SqlServer.csproj "$@"; do
    dotnet build --nologo -v q "$root/$project"
  done
}

# Starts the SQL Server stand-in in the background unless something already listens on its port.
start_database() {
  local port=$1 data=$2
  if ! (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
    dotnet "$sqlserver" --port "$port" --data "$data" --schema "$root/database/schema.sql" &
    for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && return; sleep 0.2; done
    echo "The SQL Server stand-in did not start on port $port." >&2
    return 1
  fi
}

case "${1:-}" in
  test)
    build ELRITOR_FileCreate/tests/ELRITOR_FileCreate.Tests.csproj ELRITOR/tests/ELRITOR.Tests.vbproj
    data=$(mktemp -d)
    trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$data"' EXIT
    start_database 14333 "$data"
    status=0
    mono "$runner" "$root/ELRITOR_FileCreate/tests/bin/Debug/net48/ELRITOR_FileCreate.Tests.dll" -noshadow -parallel none || status=1
    # The runner is started from the test folder, so that the interface finds its config there.
    xvfb-run -a mono "$runner" "$root/ELRITOR/tests/bin/Debug/net48/ELRITOR.Tests.dll" -noshadow -parallel none || status=1
    exit $status
    ;;
  interface)
    build
    start_database 1433 "$root/data"
    # A copy of the Mono runtime under the program's own name, so that the process carries that
    # name as it does on Windows and a second copy sees the first.
    [ -x "$bin/DRAREBEX-SELLEVEL" ] || cp "$(readlink -f "$(command -v mono)")" "$bin/DRAREBEX-SELLEVEL"
    if [ -n "${DISPLAY:-}" ]; then "$bin/DRAREBEX-SELLEVEL" "$bin/DRAREBEX-SELLEVEL.exe"
    else xvfb-run -a -s "-screen 0 1024x768x24" "$bin/DRAREBEX-SELLEVEL" "$bin/DRAREBEX-SELLEVEL.exe"; fi
    ;;
  service)
    build
    mono-service -d:"$bin" -l:"$bin/ELRITOR_FileCreate.exe.lock" "$bin/ELRITOR_FileCreate.exe"
    ;;
  database)
    build
    exec dotnet "$sqlserver" --data "$root/data" --schema "$root/database/schema.sql" "${@:2}"
    ;;
  *)
    sed -n '2,9p' "$0" | sed 's/^# \{0,1\}//'
    exit 2
    ;;
esac
