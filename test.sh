#!/usr/bin/env bash
# Builds everything, starts the stand-ins under stubs/ on this machine, runs all tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Security.sln
mono stubs/lorsadexAuthentication/bin/Debug/net48/lorsadexAuthentication.exe 8731 &
trap 'kill $! 2>/dev/null' EXIT
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/8731) 2>/dev/null && break; sleep 0.2; done
xvfb-run -a dotnet test Security.sln --no-build
