#!/usr/bin/env bash
# Builds the program, the stand-in and the tests, and runs the tests under Mono on a virtual display.
set -e
cd "$(dirname "$0")"
dotnet build
mkdir -p ~/.mono && cp ../stubs/mono.config ~/.mono/config
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  bin/Debug/net48/WindowsApplication1.Tests.dll -parallel none -noappdomain "$@"
