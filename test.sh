#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests on the X display that
# DISPLAY names. Ends with a line "N passed, N failed".
set -e
cd "$(dirname "$0")"
dotnet build tests -nologo -v quiet
out=tests/bin/Debug/net48
export COM_PORT_DIR=$(mktemp -d) LD_PRELOAD=$PWD/$out/libptysignals.so
set +e
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    $out/SerialController.Tests.exe -parallel none -noshadow "$@" | tee /tmp/xunit.log
status=${PIPESTATUS[0]}
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/echo "$((\1-\2-\3-\4)) passed, $((\2+\3)) failed"/p' /tmp/xunit.log | bash
exit $status
