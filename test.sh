#!/usr/bin/env bash
# Installs what is missing, builds everything and runs every part's tests under Mono and Xvfb.
# Ends with the line "N passed, N failed".
source "$(dirname "$0")/tools/setup.sh" || exit 1
"$ROOT/tools/servers.sh" start || exit 1
trap '"$ROOT/tools/servers.sh" stop' EXIT
passed=0; failed=0
for dll in $(ls */tests/bin/Debug/net48/*.Tests.dll | sort); do
  out=$(mktemp); xml=$(mktemp)
  start_x   # a fresh X server for each assembly: none sees what another left on the display
  (cd "$(dirname "$dll")" && timeout 900 mono "$XUNIT" "$(basename "$dll")" -noshadow -xml "$xml") >"$out" 2>&1
  kill $XVFB_PID; wait $XVFB_PID 2>/dev/null
  p=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9); f=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
  e=$(grep -o 'errors="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
  if [ -z "$p" ]; then p=0; f=1; fi
  f=$((f + ${e:-0}))
  echo "$(basename "$dll"): $p passed, $f failed"
  [ "$f" != 0 ] && cat "$out"
  passed=$((passed + p)); failed=$((failed + f)); rm -f "$out" "$xml"
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ]
