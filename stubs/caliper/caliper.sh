#!/usr/bin/env bash
# Stand-in for the caliper, a device on a serial line. A socat pseudo-terminal pair stands for the
# cable: the program's end is linked as COM<N> in LINKDIR (Mono opens "COM<N>" as a path in its
# working folder) and as /dev/ttyUSB<N> (which SerialPort.GetPortNames lists); the device end is
# served by C-Kermit in server mode in MEMORY, the folder that stands for the caliper's memory.
# The port is registered for the WMI stand-in in $HCL_SERIAL_DEVICES as a Prolific USB-to-Serial
# adapter. It runs until it is stopped (SIGTERM or Ctrl-C).
#
# In its PTL-list mode (ptl first) the device end is served by ptl.py instead, which takes the
# lists that Lista sends.
#
#   caliper.sh build                  builds ttymodem.so, the LD_PRELOAD library the program needs
#   caliper.sh [ptl] N MEMORY [LINKDIR] serves port COM<N>; LINKDIR defaults to the working folder
set -u
here=$(cd "$(dirname "$0")" && pwd)
lib="$here/ttymodem.so"
if [ ! -f "$lib" ] || [ "$here/ttymodem.c" -nt "$lib" ]; then
    gcc -shared -fPIC -O2 -o "$lib" "$here/ttymodem.c" -ldl || exit 1
fi
[ "${1:-}" = build ] && exit 0
mode=kermit
[ "${1:-}" = ptl ] && { mode=ptl; shift; }

n=$1
memory=$(mkdir -p "$2" && cd "$2" && pwd)
linkdir=$(mkdir -p "${3:-.}" && cd "${3:-.}" && pwd)
devices=${HCL_SERIAL_DEVICES:-/tmp/hcl-serial-devices}
line="$linkdir/COM$n"
device=/tmp/caliper-line-$n
pids=()

stop() {
    kill "${pids[@]}" 2> /dev/null
    rm -f "$line" "$device" "/dev/ttyUSB$n" "$devices/COM$n"
    exit 0
}
trap stop TERM INT EXIT

rm -f "$line" "$device"
socat pty,raw,echo=0,link="$line" pty,raw,echo=0,link="$device" &
pids+=($!)
for _ in $(seq 50); do [ -e "$line" ] && [ -e "$device" ] && break; sleep 0.1; done
# Holding the program's end open keeps the pair up while the program closes and reopens its port.
sleep infinity 3<> "$line" &
pids+=($!)
ln -sf "$(readlink "$line")" "/dev/ttyUSB$n" 2> /dev/null
mkdir -p "$devices"
echo "Prolific USB-to-Serial Comm Port (COM$n)" > "$devices/COM$n"

if [ "$mode" = ptl ]; then
    python3 "$here/ptl.py" "$device" "$memory" &
else
    kermit -H -B -l "$device" -b 9600 -C "set carrier-watch off, set flow none, set parity none,\
 set file names literal, set file type binary, set file patterns off, set transfer mode manual,\
 set file collision overwrite, set file incomplete discard, set receive pathnames off,\
 set send pathnames off, enable delete, cd $memory, server" > /dev/null 2>&1 < /dev/null &
fi
pids+=($!)
wait "${pids[0]}"
