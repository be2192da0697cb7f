#!/usr/bin/env bash
# Builds the program and the tests, starts the servers the tests use, runs the tests under Xvfb and
# prints "N passed, N failed". Needs the Debian packages named in README.md.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/CallaVel.Tests/CallaVel.Tests.vbproj -nologo -v q 2>&1 | grep -E "error|Build succeeded" || true
out=tests/CallaVel.Tests/bin/Debug/net48
[ -f "$out/CallaVel.Tests.dll" ] || { echo "0 passed, 1 failed"; exit 1; }
export HOME=$(mktemp -d) MONO_IOMAP=all LANG=ja_JP.UTF-8
# HKLM, which the server licence writes, is kept with the test HOME as HKCU is.
export MONO_REGISTRY_PATH=$HOME/.mono/machine POP3_PORT995=${POP3_PORT995-1}
export POP3_DIR=${POP3_DIR:-/tmp/callavel-pop3} POP3_PORT=${POP3_PORT:-11110} POP3S_PORT=${POP3S_PORT:-11995}
# SKIP_SERVERS=1 leaves the servers to whoever runs them already.
[ -n "${SKIP_SERVERS:-}" ] || for s in tests/*/start.sh; do bash "$s"; done
log=$(mktemp)
(cd "$out" && timeout 3000 xvfb-run -a -s "-screen 0 1600x1200x24" mono xunit.console.exe CallaVel.Tests.dll -noshadow -verbose "$@") 2>&1 | tee "$log" | grep -av "\[STARTING\]\|\[FINISHED\]"
[ -n "${SKIP_SERVERS:-}" ] || for s in tests/*/stop.sh; do bash "$s"; done
sum=$(grep -E "Total: [0-9]+" "$log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$sum"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$sum")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$sum"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$sum")
if [ -z "$sum" ]; then
  # Mono may end the runner while it unloads the test domain, before the summary: count the tests'
  # own lines then, when the run itself finished.
  grep -q "Finished: *CallaVel.Tests" "$log" || { echo "0 passed, 1 failed"; exit 1; }
  total=$(grep -c "\[FINISHED\]" "$log"); failed=$(grep -c "\[FAIL\]" "$log"); skipped=$(grep -c "\[SKIP\]" "$log"); errors=0
fi
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$failed" -eq 0 ]
