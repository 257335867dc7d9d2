#!/usr/bin/env bash
# Builds QUAMEZO and either starts it (./run.sh start) or runs its tests (./run.sh test) under
# Mono, with the stand-ins it needs from stubs/: the SQL Server stand-in on 127.0.0.1:14330,
# CUPS with cups-pdf's printer "PDF" (each print becomes a PDF in ~/PDF), and Xvfb when there is
# no display. The start keeps its data in ./data (QUAMEZO_DATA); the tests use a fresh folder.
set -euo pipefail
cd "$(dirname "$0")"
mode=${1:-start}
port=14330
export MONO_IOMAP=all

pids=()
cleanup() { for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done; }
trap cleanup EXIT

dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
if [ "$mode" = test ]; then
  dotnet build tests/QUAMEZO.Tests/QUAMEZO.Tests.vbproj -nologo -v q
  data=$(mktemp -d)
else
  dotnet build src/QUAMEZO.vbproj -nologo -v q
  data=${QUAMEZO_DATA:-$PWD/data}
fi
mkdir -p "$data"

log="$data/sqlserver.log"
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll --port $port --data "$data" \
  --catalog SysproCompanyA=stubs/SqlServer/SysproCompanyA.sql --catalog GBDATA=sql/GBDATA.sql \
  --alias BRADERIX=GBDATA >"$log" 2>&1 &
pids+=($!)
for _ in $(seq 1 100); do grep -q "listening" "$log" 2>/dev/null && break; sleep 0.2; done
grep -q "listening" "$log" || { cat "$log"; echo "the SQL Server stand-in did not start"; exit 1; }

if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  cupsd
  for _ in $(seq 1 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
  lpadmin -d PDF
fi

if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1366x768x24 >/dev/null 2>&1 &
  pids+=($!)
  export DISPLAY=:99
  sleep 1
fi

if [ "$mode" = test ]; then
  runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
  set +e
  mono "$runner" tests/QUAMEZO.Tests/bin/Debug/net48/QUAMEZO.Tests.dll -noshadow -parallel none -noappdomain "${@:2}" | tee "$data/tests.log"
  status=${PIPESTATUS[0]}
  set -e
  summary=$(grep -Eo "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$data/tests.log" | tail -n 1)
  read -r total errors failed skipped <<<"$(echo "$summary" | grep -Eo "[0-9]+" | tr '\n' ' ')"
  echo "$((${total:-0} - ${failed:-0} - ${errors:-0} - ${skipped:-0})) passed, $((${failed:-0} + ${errors:-0})) failed"
  [ -n "$summary" ] || status=1
  exit $status
else
  mono src/bin/Debug/net48/QUAMEZO.exe
fi
