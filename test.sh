#!/usr/bin/env bash
# Installs what is missing, starts MariaDB with the test database, builds everything and runs the
# tests under Mono in a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
./install.sh
db/start.sh sqt_test
dotnet build example/Example.vbproj -nologo -v q
dotnet build tests/MODOEUPDTSQTOLD.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
xvfb-run -a -s "-screen 0 1280x800x24" mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
  tests/bin/Debug/net48/MODOEUPDTSQTOLD.Tests.dll -noshadow -parallel none
