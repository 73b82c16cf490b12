#!/usr/bin/env bash
# Builds and starts the SQL Server stand-in (port 14330), then the program under Mono; with no X display it starts Xvfb on :99.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build OBTSReport.sln -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 1
fi
server=$(stubs/SqlServer/start 14330 stubs/SqlServer/OBTS.db)
trap 'kill $server' EXIT
cd WinOBTSReport/src/bin/Debug/net48
MONO_IOMAP=all mono WinOBTSReport.exe
