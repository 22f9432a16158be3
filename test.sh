#!/usr/bin/env bash
# Builds everything, starts the stand-ins under stubs/ on this machine, runs all tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Security.sln
mono stubs/WindowsRegistry/bin/Debug/net48/WindowsRegistry.exe
data=$(mktemp -d)
mono stubs/lorsadexAuthentication/bin/Debug/net48/lorsadexAuthentication.exe 8731 & auth=$!
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 "$data" sa Parola1 Security Legacy & sql=$!
trap 'kill $auth $sql 2>/dev/null; rm -rf "$data"' EXIT
for port in 8731 14330; do
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
xvfb-run -a dotnet test Security.sln --no-build
