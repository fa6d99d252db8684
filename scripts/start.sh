#!/usr/bin/env bash
# README's start command: builds, starts MariaDB and what the admin program needs (a display, the sc
# stand-in on PATH), and runs the admin program under Mono.
set -e
cd "$(dirname "$0")/.."
source scripts/setup.sh
dotnet build LinkServerPro.slnx
cd 002_LinkServerProManager/src/bin/Debug/net48
exec mono LinkServerProManager.exe "$@"
