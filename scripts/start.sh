#!/usr/bin/env bash
# README's start command: builds, starts MariaDB and what the admin program needs, and runs it.
set -e
cd "$(dirname "$0")/.."
source scripts/setup.sh
dotnet build LinkServerPro.slnx
