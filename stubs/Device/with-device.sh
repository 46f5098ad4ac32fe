#!/usr/bin/env bash
# Stand-in for the TIB and motor: builds the device stand-in (DeviceStandIn.exe) and the
# modem-line preload library (libptymodem.so), makes a pseudo-terminal pair with socat whose
# program side is linked as COM<n> in the working directory, starts the stand-in on the other
# side, runs the given command with LD_PRELOAD set to the library, and ends what it started.
#
#   with-device.sh [options] [--] command [args...]   run command against a stand-in
#   with-device.sh [options] --serve                  keep a stand-in up until stdin closes; each
#                                                     line read takes the motor off the interface
#                                                     or plugs the next one on (see --mot)
#   with-device.sh --no-device [--] command [args...] only build and set LD_PRELOAD (for a test
#                                                     run whose fixtures start their own stand-ins)
# options:
#   --port N         COM number (default: $COMMPORT, else 1)
#   --product NAME   motor product type (X13, ECM_3_0, ECM_WD, ECM_5_0, SYMAX_I56; default X13)
#   --mpt CODE       product type code the motor reports
#   --mot FILE       Motorola S-record file with the motor's data flash image; given several
#                    times, one motor for each, plugged on in turn
#   --tib-version N  programming interface version (default 25)
#   --cable-open     the motor cable is not connected
#   --trace          the stand-in logs every exchange on stderr
set -euo pipefail

HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
OUT="$HERE/bin"
LIB="$OUT/libptymodem.so"
EXE="$OUT/Debug/DeviceStandIn.exe"

PORT="${COMMPORT:-1}"
SERVE=0
NODEVICE=0
STANDIN_ARGS=()
while [ $# -gt 0 ]; do
  case "$1" in
    --port) PORT="$2"; shift 2 ;;
    --product|--mpt|--tib-version) STANDIN_ARGS+=("$1" "$2"); shift 2 ;;
    --mot) STANDIN_ARGS+=("$1" "$(realpath "$2")"); shift 2 ;;
    --cable-open|--trace) STANDIN_ARGS+=("$1"); shift ;;
    --serve) SERVE=1; shift ;;
    --no-device) NODEVICE=1; shift ;;
    --) shift; break ;;
    *) break ;;
  esac
done
if [ "$SERVE" = 0 ] && [ $# -eq 0 ]; then
  echo "with-device.sh: no command given (or use --serve)" >&2
  exit 2
fi

build() {
  mkdir -p "$OUT"
  (
    flock 9
    if [ ! -f "$LIB" ] || [ "$HERE/ptymodem.c" -nt "$LIB" ]; then
      gcc -shared -fPIC -O2 -o "$LIB" "$HERE/ptymodem.c" -ldl
    fi
    if [ ! -f "$EXE" ] || [ -n "$(find "$HERE" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$EXE")" ]; then
      dotnet build "$HERE/Device.vbproj" -nologo -v q >&2
    fi
  ) 9>"$OUT/.build.lock"
}
build

SOCAT_PID=""
STANDIN_PID=""
LINK="$PWD/COM$PORT"
DEVSIDE=""
LINES=""
cleanup() {
  set +e
  if [ -n "$STANDIN_PID" ]; then kill "$STANDIN_PID" 2>/dev/null; wait "$STANDIN_PID" 2>/dev/null; fi
  if [ -n "$SOCAT_PID" ]; then kill "$SOCAT_PID" 2>/dev/null; wait "$SOCAT_PID" 2>/dev/null; fi
  [ -n "$LINES" ] && rm -f "$LINES"
  [ -n "$DEVSIDE" ] && rm -f "$DEVSIDE"
  [ -n "$SOCAT_PID" ] && [ -L "$LINK" ] && rm -f "$LINK"
  return 0
}
trap cleanup EXIT
trap 'exit 130' INT TERM HUP

wait_for() {   # wait_for PID TEST ARG: up to 10 s, while process PID lives
  for _ in $(seq 100); do
    test "$2" "$3" && return 0
    kill -0 "$1" 2>/dev/null || return 1
    sleep 0.1
  done
  return 1
}

if [ "$NODEVICE" = 0 ]; then
  if [ -L "$LINK" ] && [ ! -e "$LINK" ]; then rm -f "$LINK"; fi      # left by a run that died
  if [ -e "$LINK" ]; then echo "with-device.sh: $LINK is in use" >&2; exit 1; fi
  DEVSIDE="$(mktemp -u /tmp/tib-device.XXXXXX)"
  socat PTY,link="$LINK",rawer,echo=0 PTY,link="$DEVSIDE",rawer,echo=0 &
  SOCAT_PID=$!
  wait_for "$SOCAT_PID" -L "$LINK" && wait_for "$SOCAT_PID" -L "$DEVSIDE" || { echo "with-device.sh: socat made no pty pair" >&2; exit 1; }
  PTS="$(readlink -f "$LINK")"
  LINES="${DEVICE_LINES_DIR:-/tmp}/tib-pts${PTS#/dev/pts/}.lines"
  mono "$EXE" --device "$DEVSIDE" --host "$LINK" --lines "$LINES" ${STANDIN_ARGS[@]+"${STANDIN_ARGS[@]}"} </dev/null &
  STANDIN_PID=$!
  wait_for "$STANDIN_PID" -p "$LINES" || { echo "with-device.sh: the stand-in did not start" >&2; exit 1; }
fi

if [ "$SERVE" = 1 ]; then
  echo "READY COM$PORT"
  while read -r _; do printf M >"$LINES"; done
  exit 0
fi

set +e
LD_PRELOAD="$LIB${LD_PRELOAD:+:$LD_PRELOAD}" "$@"
rc=$?
set -e
exit $rc
