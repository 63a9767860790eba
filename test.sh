#!/usr/bin/env bash
# Builds every part and runs all tests. Windows Forms needs an X display: when DISPLAY is unset
# this starts Xvfb for the run and stops it at the end.
set -eu
cd "$(dirname "$0")"
source scripts/services.sh
start_display
dotnet test EnterpriseApplications.slnx
