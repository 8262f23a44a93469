#!/usr/bin/env bash
# Builds everything and runs the tests (tests/) under Mono against the stand-ins, on a database and
# folder of their own; ends with the line "N passed, N failed".
set -e
export OA_DB=outlookattachment_tests OA_PORT=14331 OA_FOLDER=/tmp/outlookattachment-tests/ OA_FRESH_DB=1
source "$(dirname "$0")/services.sh"
# The runner runs beside the tests, in one domain whose settings are the tests' App.config, as the
# program's are its own.
bin=$ROOT/tests/bin/Debug/net48
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.* "$bin/"
cp "$bin/OutlookAttachment.Tests.dll.config" "$bin/xunit.console.exe.config"
set +e
LANG=en_GB.UTF-8 mono "$bin/xunit.console.exe" "$bin/OutlookAttachment.Tests.dll" -noappdomain "$@" | tee /tmp/outlookattachment-tests.log
status=${PIPESTATUS[0]}
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/outlookattachment-tests.log | tail -1 | tr -dc '0-9 ')
read -r total errors failed skipped <<< "$summary"
echo "$((${total:-0} - ${errors:-0} - ${failed:-0} - ${skipped:-0})) passed, $((${errors:-0} + ${failed:-0})) failed"
[ "$status" = 0 ] && [ "${total:-0}" -gt 0 ]
