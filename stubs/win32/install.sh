#!/bin/bash
# Installs the stand-in as this machine's Windows DLLs for Mono, as they are on Windows wherever an assembly
# runs from (the client NewsControl downloads carries no .dll.config nor libixwin32.so): for each assembly whose
# project imports Win32.targets, a machine-wide dllmap /etc/mono/assemblies/<name>/<name>.config pointing
# kernel32, advapi32, user32 and gdi32 (any case, as on Windows) at the built libixwin32.so by its full path.
# Run after the build; idempotent.
set -e
cd "$(dirname "$0")/../.."
lib=$(pwd)/002_IxnetraNews/bin/Debug/net48/libixwin32.so
[ -f "$lib" ] || { echo "$lib not built" >&2; exit 1; }
for proj in $(grep -rl --include='*.csproj' --include='*.vbproj' 'Win32.targets' .); do
  name=$(sed -n 's:.*<AssemblyName>\(.*\)</AssemblyName>.*:\1:p' "$proj"); name=${name:-$(basename "${proj%.*}")}
  mkdir -p "/etc/mono/assemblies/$name"
  { echo "<configuration>"
    for dll in kernel32 advapi32 user32 gdi32; do echo "  <dllmap dll=\"i:$dll\" target=\"$lib\" /><dllmap dll=\"i:$dll.dll\" target=\"$lib\" />"; done
    echo "</configuration>"; } > "/etc/mono/assemblies/$name/$name.config"
done
