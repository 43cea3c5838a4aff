#!/usr/bin/env bash
# Builds the program, the Flip stand-in and the tests, then runs the tests under Mono and Xvfb with the
# serial-line stand-in, in a throwaway HOME so that the user's saved settings stay untouched.
set -e
cd "$(dirname "$0")/.."
dotnet build tests
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
HOME=$(mktemp -d) MONO_IOMAP=all bash stubs/serial-line.sh \
    xvfb-run -a mono "$runner" tests/bin/Debug/net48/XPLAINEDGUI.Tests.dll -parallel none
