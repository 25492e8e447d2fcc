#!/usr/bin/env bash
# Builds the program and starts it under Mono on $DISPLAY. The SQL Server stand-in is started
# first on port 1433, with its data in ./data and the login sa / sa, unless something already
# listens there.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/NETHASTVB6.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 1433 data sa sa &
  until (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; do sleep 0.2; done
fi
exec mono src/bin/Debug/net48/NETHASTVB6.exe
