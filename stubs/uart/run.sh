#!/usr/bin/env bash
# Stand-in for a serial port with the MCU behind it, for the programmer's UART jobs. Builds the
# ioctl library (ptyioctl.c) when it is missing and the stand-in MCU (Mcu.vb), links a
# pseudo-terminal pair with socat, one end at the first free /dev/ttyUSB<n> (root is needed), starts
# the stand-in MCU on the other end, then runs the command it is given with LD_PRELOAD set and the
# port's name in UART_PORT; UART_MCU_LOG names a file with what the MCU printed. socat and the
# stand-in are stopped when the command ends.
#   usage: stubs/uart/run.sh COMMAND [ARGS...]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/bin"
[ -f "$here/bin/ptyioctl.so" ] || gcc -shared -fPIC -o "$here/bin/ptyioctl.so" "$here/ptyioctl.c" -ldl
dotnet build "$here/Mcu.vbproj" -nologo -v q -o "$here/bin/mcu" >/dev/null

n=0
while [ -e "/dev/ttyUSB$n" ]; do n=$((n + 1)); done
port=/dev/ttyUSB$n
far=$(mktemp -u /tmp/mcu-pty.XXXXXX)
log=$(mktemp /tmp/mcu-log.XXXXXX)
socat "pty,raw,echo=0,link=$port" "pty,raw,echo=0,link=$far" &
socat_pid=$!
trap 'kill $socat_pid ${mcu_pid:-} 2>/dev/null; rm -f "$log"' EXIT
while [ ! -e "$port" ] || [ ! -e "$far" ]; do kill -0 $socat_pid; sleep 0.1; done
mono "$here/bin/mcu/Mcu.exe" "$far" > >(tee "$log") &
mcu_pid=$!

UART_PORT=$port UART_MCU_LOG=$log LD_PRELOAD=$here/bin/ptyioctl.so "$@"
