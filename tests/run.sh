#!/usr/bin/env bash
# Builds the program and its tests, starts the SQL Server stand-in on a free loopback port with a
# data folder of its own, and runs the tests under Mono with a registry of their own. DISPLAY must
# name an X server (Xvfb will do).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/NETHASTVB6.Tests.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
work=$(mktemp -d)
port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$port" "$work/data" &
server=$!
trap 'kill $server; rm -rf "$work"' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
SQLSERVER_PORT=$port MONO_REGISTRY_PATH=$work/registry HOME=$work mono "$runner" tests/bin/Debug/net48/NETHASTVB6.Tests.dll
