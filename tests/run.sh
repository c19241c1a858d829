#!/bin/sh
# Builds VALDEBEX, its stand-ins and the tests, then runs the tests under Mono on a virtual X display.
set -e
cd "$(dirname "$0")"
[ -e /Windows/Asterisk.wav ] || { mkdir -p /Windows && cp ../stubs/Asterisk.wav /Windows/; }
dotnet build -nologo -v q -clp:ErrorsOnly VALDEBEX.Tests.vbproj
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472 -name xunit.console.exe)
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1024x800x24" mono "$runner" bin/Debug/net48/VALDEBEX.Tests.dll -noappdomain "$@"
