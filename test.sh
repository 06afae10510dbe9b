#!/bin/sh
# Builds the solution and runs every part's tests under Mono (and Xvfb, for the Windows Forms parts).
set -e
cd "$(dirname "$0")"
dotnet build Suite.sln -nologo -v q
export MONO_IOMAP=all
RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
TESTS=$(find . -path "*/tests/bin/Debug/*.Tests.dll" -not -path "./.git/*" | sort)
xvfb-run -a mono "$RUNNER" $TESTS -parallel none
