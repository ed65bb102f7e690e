#!/usr/bin/env bash
# Builds, starts the instrument stand-in (stubs/Instrument) and opens the program under Mono, with
# the broadcast setting and the FTDI stand-in's devices on 127.0.0.1; under Xvfb when there is no
# display.
set -u
cd "$(dirname "$0")"
dotnet build PelriVio.slnx -nologo -v q || exit 1
export PELRIVIO_BROADCAST=127.0.0.1 MONO_IOMAP=all
export FTD2XX_DEVICES=${FTD2XX_DEVICES:-"MR4001=127.0.0.1:1001;MR6001=127.0.0.1:1001;XX0001=127.0.0.1:1001"}
mono stubs/Instrument/bin/Debug/net48/Instrument.exe > instrument.log 2>&1 &
stand=$!
trap 'kill $stand 2>/dev/null' EXIT
if [ -n "${DISPLAY:-}" ]; then
  mono PelriVio/src/bin/Debug/net48/PelriVio.exe
else
  xvfb-run -a mono PelriVio/src/bin/Debug/net48/PelriVio.exe
fi
