# Sourced by test.sh and the start scripts: starts what the programs need and stops, on exit,
# only what it started itself.
STARTED=()
TEMPS=()
trap 'for p in "${STARTED[@]}"; do kill "$p" 2>/dev/null || true; done; rm -rf "${TEMPS[@]}"' EXIT

start_display() {
  [ -n "${DISPLAY:-}" ] && return
  local number
  number=$(mktemp)
  TEMPS+=("$number")
  # Xvfb picks a free display and writes its number once it accepts clients.
  Xvfb -displayfd 3 -nolisten tcp 3>"$number" >/dev/null 2>&1 &
  STARTED+=($!)
  until [ -s "$number" ]; do sleep 0.2; done
  export DISPLAY=":$(cat "$number")"
}

# CUPS, the print system that System.Drawing reads the installed printers from on Mono.
start_cups() {
  if ! lpstat -r 2>/dev/null | grep -q "scheduler is running"; then
    cupsd -f &
    STARTED+=($!)
    until lpstat -r 2>/dev/null | grep -q "scheduler is running"; do sleep 0.2; done
  fi
  for printer in Tipovi_Office Tipovi_Archive; do
    lpstat -p "$printer" >/dev/null 2>&1 || lpadmin -p "$printer" -E -v file:///dev/null
  done
}

# The stand-in download server (stubs/DownloadServer, built) serving folder $1 on 127.0.0.1;
# DOWNLOAD_PROXY is the proxy address that sends the Updater's requests to it.
start_download_server() {
  local portfile
  portfile=$(mktemp -u)
  TEMPS+=("$portfile")
  mono stubs/DownloadServer/bin/Debug/net48/DownloadServer.exe "$1" "$portfile" &
  STARTED+=($!)
  until [ -s "$portfile" ]; do sleep 0.2; done
  DOWNLOAD_PROXY="http://127.0.0.1:$(cat "$portfile")/"
}
