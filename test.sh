#!/bin/sh
# Builds every part, starts the web services with fresh data, runs all tests under mono
# (Xvfb for the form) and exits non-zero when one fails.
set -e
cd "$(dirname "$0")"
dotnet build TransferAndActivations.slnx -v q -nologo
vb=tests/VBTests/bin/Debug/net48
# A certificate with its key, for the X509 signature test.
openssl req -x509 -newkey rsa:2048 -nodes -subj "/CN=Test Sender" -days 2 -keyout $vb/sender.key -out $vb/sender.crt 2>/dev/null
openssl pkcs12 -export -in $vb/sender.crt -inkey $vb/sender.key -out $vb/sender.pfx -passout pass:sender \
    -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
rm -f stubs/wsattivazione/App_Data/attivazioni.txt
./services.sh start
trap './services.sh stop' EXIT
runner=$(find "$(dotnet nuget locals global-packages --list | sed 's/^[^ ]* //')" -path '*xunit.runner.console/2.9.3/tools/net48/xunit.console.exe')
xvfb-run -a mono "$runner" tests/CSharpTests/bin/Debug/net48/CSharpTests.dll $vb/VBTests.dll
