#!/usr/bin/env bash
# Builds the program, the stand-ins of stubs/ and the tests, then runs every test under Mono,
# on an Xvfb display of its own.
set -eu
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v quiet
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
MONO_IOMAP=all http_proxy=http://127.0.0.1:18080 xvfb-run -a -s "-screen 0 1024x768x24" \
  mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow -parallel none
