#!/usr/bin/env bash
# Starts the program with its stand-ins on $DISPLAY: a pty pair from socat (PORT, /dev/ttyUSB0 by
# default, for the form's COM Port list; the other end for the dongle), the form under mono, and
# the dongle stand-in in the foreground. Ends what it started when the dongle stand-in ends.
set -e
cd "$(dirname "$0")/.."
PORT=${PORT:-/dev/ttyUSB0}
DONGLE_END=/tmp/rf4ce-dongle
mkdir -p stubs/bin
gcc -shared -fPIC -o stubs/bin/ptyioctl.so stubs/ptyioctl.c -ldl
dotnet build -v q -nologo src/WindowsApplication1.vbproj
dotnet build -v q -nologo stubs/Dongle/Dongle.vbproj
export MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/bin/ptyioctl.so
trap 'kill $(jobs -p) 2>/dev/null' EXIT
socat pty,raw,echo=0,link="$PORT" pty,raw,echo=0,link=$DONGLE_END &
while [ ! -e "$PORT" ] || [ ! -e $DONGLE_END ]; do sleep 0.1; done
(cd src/bin/Debug/net48 && exec mono WindowsApplication1.exe) &
mono stubs/Dongle/bin/Debug/net48/Dongle.exe $DONGLE_END
