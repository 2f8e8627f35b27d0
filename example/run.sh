#!/usr/bin/env bash
# Starts the example host on the demo site under Xvfb (or on $DISPLAY when one is set).
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build example/Example.vbproj -nologo -v q -clp:ErrorsOnly
bash stubs/sqlserver/start.sh example/demo-data.sql
exe=example/bin/Debug/net48/GarlaRenExample.exe
if [ -n "${DISPLAY:-}" ]; then mono "$exe" "$@"; else xvfb-run -a -s "-screen 0 1600x1000x24" mono "$exe" "$@"; fi
