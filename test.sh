#!/bin/sh
# Builds every part, starts the web services with fresh data, runs all tests under mono
# (Xvfb for the form) and exits non-zero when one fails.
set -e
cd "$(dirname "$0")"
dotnet build TransferAndActivations.slnx -v q -nologo
rm -f stubs/wsattivazione/App_Data/attivazioni.txt
./services.sh start
trap './services.sh stop' EXIT
runner=$(find "$(dotnet nuget locals global-packages --list | sed 's/^[^ ]* //')" -path '*xunit.runner.console/2.9.3/tools/net48/xunit.console.exe')
xvfb-run -a mono "$runner" tests/CSharpTests/bin/Debug/net48/CSharpTests.dll
