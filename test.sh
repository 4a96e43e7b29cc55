#!/usr/bin/env bash
# Builds every part and runs every test project under Mono.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ] && command -v Xvfb >/dev/null; then
  Xvfb :98 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:98
  trap 'kill %1 2>/dev/null' EXIT
  sleep 1
fi
dotnet build BackEnd.slnx -nologo -v q -clp:ErrorsOnly || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
status=0
for dll in */tests/*.Tests/bin/Debug/net48/*.Tests.dll; do
  mono "$runner" "$dll" -noshadow 2>&1 | tee -a "$log" || status=1
done
total=$(grep -oE 'Total: [0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE '(Errors|Failed): [0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
rm -f "$log"
echo "$((total - failed)) passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$total" -gt 0 ] || status=1
exit $status
