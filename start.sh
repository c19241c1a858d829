#!/bin/sh
# Builds VALDEBEX and starts it as its users would, on the X display in DISPLAY. The spectrometer
# stand-in answers on COM2 (Unispec.ini's default port) through a socat pseudo-terminal pair, the
# CE stand-ins sit beside VALDEBEX.exe, and stubs/ (the help viewer stand-in) is on PATH.
# Extra arguments go to the spectrometer stand-in (its battery volts).
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q stubs/Spectrometer >/dev/null
dotnet build -nologo -v q src >/dev/null
# Windows CE's system sound \Windows\Asterisk.wav is /Windows/Asterisk.wav here.
[ -e /Windows/Asterisk.wav ] || { mkdir -p /Windows && cp stubs/Asterisk.wav /Windows/; }
run=$(mktemp -d)
socat pty,raw,echo=0,link="$run/COM2" pty,raw,echo=0,link="$run/spectrometer" &
socat=$!
while [ ! -e "$run/spectrometer" ]; do sleep 0.1; done
mono stubs/Spectrometer/bin/Debug/net48/Spectrometer.exe "$run/spectrometer" "$@" &
device=$!
: > "$run/GPI5"
COM2="$run/COM2" GPI5="$run/GPI5" PATH="$PWD/stubs:$PATH" MONO_IOMAP=all mono src/bin/Debug/net48/VALDEBEX.exe || true
kill $device $socat 2>/dev/null
