#!/bin/sh
# Runs the project on a machine without the stick, with what it needs from stubs/:
#   stubs/run.sh test                   builds everything and runs all tests
#   stubs/run.sh calraria               starts CalraRia beside a stick stand-in at COM7
#   stubs/run.sh programmer [firmware]  starts WELLABEX Programmer beside a stick stand-in at COM7
# Windows need a display (DISPLAY, e.g. an Xvfb server); linking /dev/ttyUSB7 needs root.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "$top/stubs/bin"
gcc -shared -fPIC -o "$top/stubs/bin/ptyshim.so" "$top/stubs/ptyshim.c" -ldl
export LD_PRELOAD="$top/stubs/bin/ptyshim.so"
case "$1" in
    test) exec dotnet test "$top/tests/Tests.vbproj" ;;
    calraria) project=001_CalraRia/src/CalraRia ;;
    programmer) project=002_WELLABEXProgrammer/src/WELLABEXProgrammer ;;
    *) echo "usage: $0 test|calraria|programmer [firmware]" >&2; exit 2 ;;
esac
shift
LD_PRELOAD= dotnet build "$top/$project.vbproj"
python3 "$top/stubs/renmerio_stick.py" 7 --ftdi RRS00007 --serial 1234567 --flash /tmp/renmerio-flash.bin &
stick=$!
trap 'kill $stick' EXIT
trap 'exit 1' INT TERM
sleep 1
mono "$(dirname "$top/$project")/bin/Debug/net48/$(basename "$project").exe" "$@"
