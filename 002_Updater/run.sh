#!/usr/bin/env bash
# Starts the Updater against its stand-ins (see README): the download server offers version
# 1.0.0.1 and the installer stand-in; the registry, kept in a temporary MONO_REGISTRY_PATH, names
# an install folder holding the main-program stand-in, at version 1.0.0.0. Arguments go to the
# Updater ("1" installs at once). Everything started is stopped when the Updater closes.
set -eu
cd "$(dirname "$0")/.."
source scripts/services.sh
for project in 002_Updater/src/Updater.vbproj stubs/DownloadServer stubs/StandIn; do
  dotnet build -v q -nologo "$project" >/dev/null
done
work=$(mktemp -d)
TEMPS+=("$work")
offer="$work/server/Instalacije/PutninalogNET4WEB"
mkdir -p "$offer" "$work/installed"
echo 1.0.0.1 > "$offer/Verzija.txt"
cp stubs/StandIn/bin/Debug/net48/StandIn.exe "$offer/PutniUpdateN4W.exe"
cp stubs/StandIn/bin/Debug/net48/StandIn.exe "$work/installed/Putni nalog NET4WEB.exe"
for value in "Path=$work/installed" "Version=1.0.0.0"; do
  key="$work/registry/LocalMachine/software/drabera/putninalognet4web/$(echo "${value%%=*}" | tr A-Z a-z)"
  mkdir -p "$key"
  printf '<values>\n<value name="%s"\ntype="string">%s</value>\n</values>\n' "${value%%=*}" "${value#*=}" > "$key/values.xml"
done
start_download_server "$work/server"
start_display
http_proxy=$DOWNLOAD_PROXY MONO_IOMAP=all MONO_REGISTRY_PATH="$work/registry" \
  mono 002_Updater/src/bin/Debug/net48/Updater.exe "$@"
echo "The stand-ins recorded:"
cat "$work/installed/stand-ins.log" 2>/dev/null || echo "(nothing ran)"
