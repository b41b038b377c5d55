#!/usr/bin/env bash
# Builds everything, then runs it here with the stand-ins from stubs/ (see README.md):
#   bash run.sh test              runs all tests
#   bash run.sh start [args...]   starts the simulated devices and the program; args such as
#                                 doexpert pass through to it
#   bash run.sh example           starts the simulated devices and runs the libraries' example
# LMSIM_ARGS chooses the simulated devices (stubs/lmsim/Program.vb), e.g. LMSIM_ARGS="12F=2.1 --pot 30".
set -euo pipefail
cd "$(dirname "$0")"
# the window needs an X display: Xvfb where there is none
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1024x900x24" bash run.sh "$@"; fi
mkdir -p stubs/bin
gcc -shared -fPIC -O2 -o stubs/bin/libwinmm.so stubs/native/winmm.c
gcc -shared -fPIC -O2 -o stubs/bin/libptyserial.so stubs/native/ptyserial.c -ldl
dotnet build -nologo -v q -clp:ErrorsOnly Lightning.slnx

export LD_LIBRARY_PATH="$PWD/stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export LD_PRELOAD="$PWD/stubs/bin/libptyserial.so"

with_devices() {
  coproc SIM { exec mono stubs/lmsim/bin/Debug/net48/lmsim.exe ${LMSIM_ARGS:-}; }
  local line
  while read -r line <&"${SIM[0]}"; do echo "$line"; [ "$line" = ready ] && break; done
  local status=0
  "$@" || status=$?
  # closing its input stops the simulated devices and removes their /dev links
  eval "exec ${SIM[1]}>&-"
  wait "$SIM_PID" || true
  return "$status"
}

case "${1:-}" in
  test) dotnet test -nologo --no-build Lightning.slnx ;;
  start) shift; with_devices mono Lightning_mini_config/bin/Debug/net48/Lightningminiconfig.exe "$@" ;;
  example) with_devices mono examples/bin/Debug/net48/example.exe ;;
  *) echo "usage: bash run.sh test | start [args...] | example" >&2; exit 2 ;;
esac
