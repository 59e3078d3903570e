#!/bin/bash
# Builds everything and runs all tests under Xvfb; ends with "N passed, N failed" and keeps the
# test runner's exit code.
cd "$(dirname "$0")"
# The tests keep to their own update stand-in and firewall rules file.
export UPDATE_STANDIN_PORT=8766 UPDATE_STANDIN_FILE=/tmp/update-test.xml FIREWALL_STANDIN_FILE=/tmp/firewall-test-rules.txt
source stubs/env.sh
log=$(mktemp)
dotnet build tests -nologo || exit 1
http_proxy="$UPDATE_STANDIN_PROXY" xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests --no-build 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
summary=$(grep -E "(Passed|Failed)!  - " "$log" | tail -1)
passed=$(echo "$summary" | sed -n 's/.*Passed: *\([0-9]*\).*/\1/p')
failed=$(echo "$summary" | sed -n 's/.*Failed: *\([0-9]*\),.*/\1/p')
echo "${passed:-0} passed, ${failed:-0} failed"
exit $rc
