#!/bin/sh
# Builds the solution and runs the tests of every test project in it under Mono (and Xvfb, for the
# Windows Forms parts).
set -e
cd "$(dirname "$0")"
dotnet build Suite.sln -nologo -v q
export MONO_IOMAP=all
# Mono's file dialog opens in ~/Desktop and shows a message box where it is missing.
mkdir -p "$HOME/Desktop"
RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
TESTS=$(grep -o '"[^"]*[\\/]tests[\\/][^"]*proj"' Suite.sln | tr -d '"' | tr '\\' '/' | while read -r p; do
    ls "$(dirname "$p")"/bin/Debug/*.Tests.dll; done)
xvfb-run -a mono "$RUNNER" $TESTS -parallel none -noshadow
