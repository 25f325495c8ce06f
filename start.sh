#!/bin/sh
# Starts MelreDex against its stand-ins: builds it and the installer stand-in (served as the
# sample update's Setup.exe), serves stubs/site on 127.0.0.1:$PORT as the update site and runs
# the program with http_proxy pointing there (under xvfb-run when there is no display).
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8765}
UPDATES=stubs/site/Download/Files/Updates
VERSION=$(sed -n 's:.*<AvailableVersion>\(.*\)</AvailableVersion>.*:\1:p' $UPDATES/UpdateVersion8.xml)
dotnet build src -v q -nologo
dotnet build stubs/installer -v q -nologo
mkdir -p $UPDATES/$VERSION
cp stubs/installer/bin/Debug/net48/Installer.exe $UPDATES/$VERSION/Setup.exe
python3 stubs/site.py $PORT stubs/site &
SITE=$!
trap 'kill $SITE' EXIT
sleep 1
[ -n "$DISPLAY" ] || XVFB="xvfb-run -a"
MONO_IOMAP=all http_proxy=http://127.0.0.1:$PORT $XVFB mono src/bin/Debug/net48/MelreDex.exe
