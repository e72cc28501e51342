#!/usr/bin/env bash
# Builds everything that compiles and runs the tests under Mono (and Xvfb for window handles).
set -eo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# The tests save settings: each run starts from none.
export XDG_DATA_HOME="$(mktemp -d)"
bash stubs/build.sh
dotnet build -nologo -v q starter/src/starter.vbproj

dotnet build -nologo -v q tests/tests.vbproj
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
LD_PRELOAD="$PWD/stubs/bin/libptyshim.so" xvfb-run -a mono "$runner" tests/bin/Debug/net48/tests.dll -parallel none "$@"
