#!/bin/bash
# Builds the whole tree and runs every xunit test assembly under Mono; ends with "N passed, N failed".
set -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Ixnetra.sln -nologo -v q || exit 1
# the Windows DLL stand-in for assemblies loaded from anywhere (the downloaded client)
stubs/win32/install.sh || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
out=$(mktemp)
status=0
# each test assembly in its own runner process
for dll in tests/*/bin/Debug/net48/*Tests.dll; do
  # Mono can hang unloading the test domain (its timer thread aborted mid-sort): a hung run is run again
  for try in 1 2; do
    timeout 300 xvfb-run -a mono "$runner" "$dll" -noshadow > "$out.one" 2>&1; rc=$?
    [ $rc -eq 124 ] || break
  done
  tee -a "$out" < "$out.one"; [ $rc -eq 0 ] || status=1
done
awk '/Total: +[0-9]+, Errors:/ { gsub(/,/, ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Errors:") e += $(i+1); if ($i == "Failed:") f += $(i+1); if ($i == "Skipped:") s += $(i+1) } }
     END { printf "%d passed, %d failed\n", t - e - f - s, f + e }' "$out"
rm -f "$out" "$out.one"
exit $status
