#!/usr/bin/env bash
# README's test command: installs what is missing, starts the services, builds everything and runs all tests.
set -e
cd "$(dirname "$0")/.."
source scripts/setup.sh
dotnet build LinkServerPro.slnx
dotnet test LinkServerPro.slnx --no-build -m:1
