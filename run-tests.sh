#!/usr/bin/env bash
# Builds both programs, the stand-ins in stubs/ and the tests, then runs every test under mono
# and Xvfb, inside a network namespace of its own where only loopback is up.
set -e
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly\;NoSummary
cd tests/bin/Debug/net48
rc=0
unshare -n sh -c 'ip link set lo up && MONO_IOMAP=all xvfb-run -a mono --debug xunit.console.exe Tests.dll -noappdomain -parallel none' > run.log 2>&1 || rc=$?
cat run.log
awk '/Tests  Total:/ { gsub(/,/, ""); print $3 - $5 - $7 - $9 " passed, " $5 + $7 " failed" }' run.log
exit $rc
