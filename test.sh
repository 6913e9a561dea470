#!/bin/sh
# Builds every part, runs all tests under mono and exits non-zero when one fails.
set -e
cd "$(dirname "$0")"
dotnet build TransferAndActivations.slnx -v q -nologo
runner=$(find "$(dotnet nuget locals global-packages --list | sed 's/^[^ ]* //')" -path '*xunit.runner.console/2.9.3/tools/net48/xunit.console.exe')
mono "$runner" tests/CSharpTests/bin/Debug/net48/CSharpTests.dll
