#!/usr/bin/env bash
# Builds the program and its tests, starts the FTP stand-in and runs the tests with xunit's
# console runner under mono and xvfb-run, on a new demo database.
set -e
cd "$(dirname "$0")/.."
dotnet build tests/QualityCheck.Tests.vbproj -nologo -v q
bash stubs/ftp-server.sh
out=tests/bin/Debug/net48/linux-x64
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out"/
export UTS_DB="$(mktemp -d)/uts.db" MONO_IOMAP=all
xvfb-run -a mono "$out"/xunit.console.exe "$out"/QualityCheck.Tests.dll -parallel none -noshadow "$@"
