#!/usr/bin/env bash
# Starts the module as the system's menu does, through example/, against the database sqt of
# db/start.sh. Its one argument is the tagged string (see README.md).
set -euo pipefail
cd "$(dirname "$0")"
./install.sh
db/start.sh sqt
dotnet build example/Example.vbproj -nologo -v q >/dev/null
exec mono example/bin/Debug/net48/Example.exe "$1"
