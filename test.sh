#!/usr/bin/env bash
# Builds the library, its stand-ins, the example and the tests, then runs the tests under Mono and
# Xvfb. The registry writes of the tests go to a throw-away home.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build example -v q -nologo
dotnet build tests -v q -nologo
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
home="$(mktemp -d)"
trap 'rm -rf "$home"' EXIT
HOME="$home" MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Debug/net48/BExControls.Tests.dll -parallel none "$@"
