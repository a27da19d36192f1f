#!/usr/bin/env bash
# Builds everything and starts the program under Mono (under Xvfb when there is no DISPLAY), with
# its stand-ins: stubs/bin on the PATH (explorer.exe) and the stand-in release server on loopback.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build DataDump.slnx -nologo -v q -clp:ErrorsOnly
bash stubs/ReleaseServer/start.sh
export PATH="$PWD/stubs/bin:$PATH" MONO_IOMAP=all
cd 002_DataDumpDevices/src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then exec mono DataDumpDevices.exe; else exec xvfb-run -a mono DataDumpDevices.exe; fi
