# Sourced by test.sh and the start scripts: starts what the programs need and stops, on exit,
# only what it started itself.
STARTED=()
trap 'for p in "${STARTED[@]}"; do kill "$p" 2>/dev/null || true; done' EXIT

start_display() {
  [ -n "${DISPLAY:-}" ] && return
  local n=99
  while [ -e "/tmp/.X$n-lock" ]; do n=$((n + 1)); done
  Xvfb ":$n" -nolisten tcp >/dev/null 2>&1 &
  STARTED+=($!)
  export DISPLAY=":$n"
  while [ ! -e "/tmp/.X11-unix/X$n" ]; do sleep 0.2; done
}
