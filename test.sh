#!/usr/bin/env bash
# Builds every project of the solution, then runs every test assembly under Mono (xunit console
# runner, inside Xvfb for Windows Forms) and prints "N passed, N failed". Exits 1 on any failure.
set -u
cd "$(dirname "$0")"
dotnet build Lormevan.Telephony.sln -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
# A registry of the run's own for LocalMachine, so tests need no root and leave no trace.
export MONO_REGISTRY_PATH=$(mktemp -d)
results=$(mktemp -d)
rc=0
for dll in tests/*/bin/Debug/net48/*Tests.dll; do
  xvfb-run -a mono "$runner" "$dll" -noshadow -xml "$results/$(basename "$dll").xml" || rc=1
done
sum() { grep -ho "<assembly [^>]*" "$results"/*.xml | grep -o " $1=\"[0-9]*\"" | grep -o "[0-9]*" | awk "{s+=\$1} END {print s+0}"; }
passed=$(sum passed); failed=$(( $(sum failed) + $(sum errors) ))
echo "${passed:-0} passed, ${failed} failed"
[ "$rc" = 0 ] && [ "$failed" = 0 ] && [ "${passed:-0}" -gt 0 ]
