#!/usr/bin/env bash
# Starts the Tipovi example: makes sure CUPS runs and has its two printers, then lists them.
set -eu
cd "$(dirname "$0")/.."
source scripts/services.sh
start_cups
dotnet build -v q 003_Tipovi/example >/dev/null
mono 003_Tipovi/example/bin/Debug/net48/Tipovi.Example.exe
