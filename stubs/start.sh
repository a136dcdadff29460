#!/usr/bin/env bash
# Builds and starts QualityCheck with its stand-ins: the FTP server on 127.0.0.1 and UTS_Core's,
# which creates the demo database uts.db beside the program when it is missing.
set -e
cd "$(dirname "$0")/.."
dotnet build src/QualityCheck.vbproj -nologo -v q
bash stubs/ftp-server.sh
export MONO_IOMAP=all
exe=src/bin/Debug/net48/linux-x64/QualityCheck.exe
if [ -n "$DISPLAY" ]; then exec mono "$exe"; else exec xvfb-run -a mono "$exe"; fi
