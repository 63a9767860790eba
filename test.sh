#!/usr/bin/env bash
# Builds every part and runs all tests. Windows Forms needs an X display: when DISPLAY is unset
# this starts Xvfb for the run; CUPS is started when not running. It stops what it started.
set -eu
cd "$(dirname "$0")"
source scripts/services.sh
start_display
start_cups
dotnet test EnterpriseApplications.slnx
