#!/usr/bin/env bash
# The test command: starts everything as start.sh does, runs the tests in tests/ against the page,
# then stops what it started.
set -uo pipefail
root=$(cd "$(dirname "$0")" && pwd)
if ! bash "$root/start.sh"; then bash "$root/start.sh" stop; exit 1; fi
dotnet test "$root/tests/ReportTests.vbproj" -nologo
status=$?
bash "$root/start.sh" stop
exit $status
