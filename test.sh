#!/usr/bin/env bash
# Builds every part and runs the test assembly of each Tests/<Name>/ project under Mono; the last line is "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Evviria.PDF.sln -c Release -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }

# WinForms tests need a display: start Xvfb when there is none.
xvfb_pid=""
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  xvfb_pid=$!
  export DISPLAY=:99
  sleep 2
fi

runner=$(ls ~/.nuget/packages/xunit.runner.console/*/tools/net472/xunit.console.exe | tail -n 1)
passed=0; failed=0
for dir in Tests/*/; do
  dll=$dir/bin/Release/$(basename "$dir").dll
  echo "== $dll"
  out=$(mono "$runner" "$dll" -noshadow -parallel none 2>&1)
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+, Errors: ' | tail -n 1)
  if [ -z "$line" ]; then
    failed=$((failed + 1))
    continue
  fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  fails=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - fails - skipped))
  failed=$((failed + fails + errors))
done

[ -n "$xvfb_pid" ] && kill "$xvfb_pid" 2>/dev/null
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
