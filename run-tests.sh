#!/usr/bin/env bash
# Builds every part, starts the instrument stand-in (stubs/Instrument) and runs every test under
# Mono and Xvfb, with the broadcast setting on 127.0.0.1. Prints "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build PelriVio.slnx -nologo -v q || exit 1
export PELRIVIO_BROADCAST=127.0.0.1 FTD2XX_DEVICES="MR4001=127.0.0.1:1001;MR6001=127.0.0.1:1001;XX0001=127.0.0.1:1001" MONO_IOMAP=all
export INSTRUMENT_FLASH_DUMP=$(mktemp)
mono stubs/Instrument/bin/Debug/net48/Instrument.exe > instrument.log 2>&1 &
stand=$!
trap 'kill $stand 2>/dev/null; rm -f "$INSTRUMENT_FLASH_DUMP"' EXIT
sleep 1
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
xvfb-run -a mono "$runner" \
  CommLibrary2/tests/bin/Debug/net48/CommLibrary2.Tests.dll \
  CommLibrary/tests/bin/Debug/net48/CommLibrary.Tests.dll \
  PelriVio/tests/bin/Debug/net48/PelriVio.Tests.dll -parallel none -xml test-results.xml
status=$?
count() { grep -o "<assembly [^>]* $1=\"[0-9]*\"" test-results.xml | grep -o "$1=\"[0-9]*" | grep -o '[0-9]*$' | awk '{s+=$1} END {print s+0}'; }
passed=$(count passed)
failed=$(count failed)
echo "$passed passed, $failed failed"
exit $status
