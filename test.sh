#!/usr/bin/env bash
# Builds, then runs every test project under tests/ with xunit.runner.console under Mono and Xvfb.
set -uo pipefail
cd "$(dirname "$0")"
./build.sh || { echo "0 passed, 1 failed"; exit 1; }
packages=$(dotnet nuget locals global-packages --list | sed 's/^[^:]*: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
passed=0; failed=0; broken=0
for proj in tests/*/*.csproj tests/*/*.vbproj; do
  [ -e "$proj" ] || continue
  name=$(basename "${proj%.*}")
  dir=$(dirname "$proj")
  dll="$dir/bin/Debug/$name.dll"
  xml="$dir/bin/results.xml"
  rm -f "$xml"
  echo "== $name"
  # Mono can deadlock unloading the test AppDomain after the last test (its timer thread is aborted
  # mid-sort); the runner then writes no results, and the project is run once more.
  for try in 1 2; do
    (cd "$dir/bin/Debug" && timeout -k 10 600 xvfb-run -a mono "$runner" "$name.dll" -noshadow -parallel none -xml "../results.xml")
    [ -s "$xml" ] && break
    pkill -9 -f "xunit.console.exe $name.dll" 2>/dev/null
    echo "$name: the runner ended without results (try $try)"
  done
  if [ ! -s "$xml" ]; then
    echo "$name: the test project could not run"; broken=$((broken + 1)); continue
  fi
  read -r p f < <(python3 - "$xml" <<'PY'
import sys, xml.etree.ElementTree as ET
p = f = 0
for a in ET.parse(sys.argv[1]).getroot().iter("assembly"):
    p += int(a.get("passed", 0)); f += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(p, f)
PY
)
  passed=$((passed + p)); failed=$((failed + f))
done
echo "$passed passed, $((failed + broken)) failed"
[ "$failed" -eq 0 ] && [ "$broken" -eq 0 ]
