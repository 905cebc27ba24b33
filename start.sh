#!/usr/bin/env bash
# Builds vbADOdemo and starts it under Mono, on a new Xvfb display when there is none.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src
if [ -n "${DISPLAY:-}" ]; then mono src/bin/Debug/net48/vbADOdemo.exe
else xvfb-run -a mono src/bin/Debug/net48/vbADOdemo.exe; fi
