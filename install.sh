#!/usr/bin/env bash
# Installs what the module needs here and is missing: Mono to run it, Xvfb for a window with no
# display, MariaDB for its data. The .NET SDK that builds it is already on the machine.
set -euo pipefail
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v mariadbd >/dev/null || need+=(mariadb-server)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
