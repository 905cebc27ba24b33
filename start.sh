#!/usr/bin/env bash
# Builds vbADOdemo and starts it under Mono, on a new Xvfb display when there is none, with the
# SQL Server stand-in (stubs/SqlServer) answering from stubs/SqlServer/data until the program ends,
# and the serial-port stand-in (stubs/coredll) reading the FIFO COM1 made here.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src
dotnet build stubs/SqlServer
gcc -shared -fPIC -o src/bin/Debug/net48/libcoredll.so stubs/coredll/coredll.c
[ -e COM1 ] || mkfifo COM1
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe stubs/SqlServer/data &
stub=$!
trap 'kill $stub' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; do sleep 0.2; done
if [ -n "${DISPLAY:-}" ]; then mono src/bin/Debug/net48/vbADOdemo.exe
else xvfb-run -a mono src/bin/Debug/net48/vbADOdemo.exe; fi
