#!/usr/bin/env bash
# Builds every part of the repository (native stand-ins, then all .NET projects) and runs all tests.
#   ./build.sh          build and test
#   ./build.sh build    build only
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
cd "$root"

# Native stand-ins (C), each folder under stubs/ with a Makefile.
for mk in stubs/*/Makefile; do
  [ -f "$mk" ] && make -s -C "$(dirname "$mk")"
done

# All .NET projects, through one solution made on the fly.
mkdir -p build
rm -f build/all.sln build/all.slnx
dotnet new sln -o build -n all --format sln >/dev/null
projects=$(git ls-files '*.csproj' '*.vbproj' | grep -v -x -e '002_ALBENO/src/ALBENO.vbproj')
dotnet sln build/all.sln add $projects >/dev/null
dotnet build build/all.sln -nologo -v q -clp:NoSummary -m:1

[ "${1:-}" = "build" ] && exit 0

# Tests: every test assembly, run by the xunit console runner under Mono inside Xvfb.
export MONO_IOMAP=all LANG=en_US.UTF-8
export ODBCSYSINI="$root/stubs/odbc-text"
export PATH="$root/stubs/notepad:$PATH"
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
passed=0; failed=0
for dll in $(find . -path '*/tests/*' -path '*/bin/Debug/net48/*' -name '*.Tests.dll' | sort); do
  echo "== $dll"
  out=$(xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$dll" -noappdomain -parallel none 2>&1) || true
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + t - f - s)); failed=$((failed + f + e))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
