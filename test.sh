#!/usr/bin/env bash
# Builds every part and runs all tests. Windows Forms needs an X display: when DISPLAY is unset
# this starts Xvfb for the run; CUPS is started when not running, and the Updater's stand-in
# download server for the run, with a registry of its own. It stops what it started.
set -eu
cd "$(dirname "$0")"
source scripts/services.sh
start_display
start_cups
dotnet build EnterpriseApplications.slnx
export UPDATER_SERVER_ROOT=$(mktemp -d) MONO_REGISTRY_PATH=$(mktemp -d) MONO_IOMAP=all
TEMPS+=("$UPDATER_SERVER_ROOT" "$MONO_REGISTRY_PATH")
start_download_server "$UPDATER_SERVER_ROOT"
export UPDATER_PROXY=$DOWNLOAD_PROXY
dotnet test --no-build EnterpriseApplications.slnx
