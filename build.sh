#!/usr/bin/env bash
# Builds every part of the repository (native stand-ins, then all .NET projects) and runs all tests.
#   ./build.sh          build and test
#   ./build.sh build    build only
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
cd "$root"

if [ "${1:-}" != "test" ]; then
  # Native stand-ins (C), each folder under stubs/ with a Makefile.
  for mk in stubs/*/Makefile; do
    [ -f "$mk" ] && make -s -C "$(dirname "$mk")"
  done

  # The elevation grid is kept gzip'd in the repository.
  gzip -dc 002_ALBENO/src/world.10min.elevation.gz > 002_ALBENO/src/world.10min.elevation

  # All .NET projects, through one solution made on the fly.
  mkdir -p build
  rm -f build/all.sln build/all.slnx
  dotnet new sln -o build -n all --format sln >/dev/null
  projects=$(git ls-files '*.csproj' '*.vbproj')
  dotnet sln build/all.sln add $projects >/dev/null
  dotnet build build/all.sln -nologo -v q -m:1

  [ "${1:-}" = "build" ] && exit 0
  # The tests run inside one virtual display.
  exec xvfb-run -a -s "-screen 0 1280x1024x24" "$0" test
fi

# Tests: the assembly of every test project, run by the xunit console runner under Mono.
export MONO_IOMAP=all LANG=en_US.UTF-8
export ODBCSYSINI="$root/stubs/odbc-text"
export PATH="$root/stubs/notepad:$PATH"
printf 'pcm.!default { type null }\nctl.!default { type null }\n' > build/alsa-null.conf
export ALSA_CONFIG_PATH="$root/build/alsa-null.conf"
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
passed=0; failed=0
for proj in $(git ls-files '*/tests/*.csproj' '*/tests/*.vbproj'); do
  dll="$(dirname "$proj")/bin/Debug/net48/$(basename "${proj%.*}").dll"
  echo "== $dll"
  out=$(mono "$runner" "$dll" -noappdomain -parallel none 2>&1) || true
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + t - f - s)); failed=$((failed + f + e))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
