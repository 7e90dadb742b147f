#!/bin/sh
# Builds every part that builds and runs the tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build core/tests/core.Tests.vbproj -nologo -v q
dotnet build ImageMerger/tests/ImageMerger.Tests.vbproj -nologo -v q
NUNIT="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
xvfb-run -a mono "$NUNIT" --noresult --inprocess core/tests/bin/Debug/net48/core.Tests.exe \
    ImageMerger/tests/bin/Debug/net48/ImageMerger.Tests.dll
