#!/usr/bin/env bash
# Instrument stand-in: plays the total station on a virtual serial line; not the real device.
# socat makes a pty pair whose program end is DIR/COM1 (Mono opens a port name as a path in its
# working directory) and whose instrument end is DIR/INSTR. On INSTR this script sends a raw data
# or coordinates file line by line, as a download does, and stores what the program sends.
# ptyserial.c, preloaded into the program, lets Mono open the pty as a serial port.
#
#   instrument.sh lib                build stubs/ptyserial.so and print its path
#   instrument.sh line DIR [PORT]    start the line DIR/PORT (default COM1) <-> DIR/INSTR
#   instrument.sh send DIR FILE      send FILE's lines to the program, each ended by CR LF
#   instrument.sh store DIR OUT      store what the program sends in OUT, until stopped
#   instrument.sh stop DIR           stop the line
#   instrument.sh exec CMD...        run CMD with the library preloaded (the tests run this way)
#   instrument.sh start              build SerialEventPump (Mono never raises DataReceived) and
#                                    start the program through it in stubs/bin/Debug/net48, with
#                                    the line there
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
lib=$here/ptyserial.so

build_lib() {
    [ "$lib" -nt "$here/ptyserial.c" ] || gcc -shared -fPIC -O2 -o "$lib" "$here/ptyserial.c" -ldl
}

case "${1:-}" in
lib)
    build_lib; echo "$lib" ;;
line)
    dir=$(cd "$2" && pwd); port=${3:-COM1}
    rm -f "$dir/$port" "$dir/INSTR"
    socat "pty,link=$dir/$port,raw,echo=0" "pty,link=$dir/INSTR,raw,echo=0" &
    echo $! > "$dir/instrument.pids"
    for _ in $(seq 50); do [ -e "$dir/$port" ] && [ -e "$dir/INSTR" ] && break; sleep 0.1; done
    # Both ends are held open, so that socat outlives the program closing and reopening its port.
    sleep infinity 3<>"$dir/$port" 4<>"$dir/INSTR" &
    echo $! >> "$dir/instrument.pids" ;;
send)
    while IFS= read -r l || [ -n "$l" ]; do
        printf '%s\r\n' "${l%$'\r'}"
        sleep 0.02
    done < "$3" > "$2/INSTR" ;;
store)
    exec cat "$2/INSTR" > "$3" ;;
stop)
    [ -f "$2/instrument.pids" ] && kill $(cat "$2/instrument.pids") 2>/dev/null || true
    rm -f "$2/instrument.pids" ;;
exec)
    shift; build_lib
    LD_PRELOAD=$lib MONO_IOMAP=all exec "$@" ;;
start)
    build_lib
    dotnet build "$here/SerialEventPump.vbproj" >/dev/null
    bin=$here/bin/Debug/net48
    "$0" line "$bin"
    cd "$bin" && LD_PRELOAD=$lib MONO_IOMAP=all mono SerialEventPump.exe ;;
*)
    sed -n '2,16p' "$0"; exit 2 ;;
esac
