#!/bin/sh
# Builds everything and runs the tests under Mono on a virtual display; ends with "N passed, N failed".
set -e
cd "$(dirname "$0")/.."
dotnet build VBS.slnx -nologo -v quiet
export PATH="$PWD/stubs:$PATH" MONO_IOMAP=all
runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48" -name xunit.console.exe)
status=0
rm -f tests/bin/results.xml
xvfb-run -a mono "$runner" tests/bin/Debug/net48/VBSTests.dll -parallel none -noshadow -noappdomain -xml tests/bin/results.xml "$@" || status=$?
total=$(grep -o '<assembly [^>]*' tests/bin/results.xml | sed 's/.* total="\([0-9]*\)".*/\1/')
failed=$(grep -o '<assembly [^>]*' tests/bin/results.xml | sed 's/.* failed="\([0-9]*\)".*/\1/')
echo "$((total - failed)) passed, $failed failed"
exit $status
