#!/usr/bin/env bash
# Builds and starts the stand-in web service and the program:
#   bash start.sh USERNAME NAME GROUP LOCATION
# The program runs in the folder run/, where the C: folders that the code names exist. Without a
# DISPLAY it runs on an Xvfb screen at :99.
set -e
top=$(cd "$(dirname "$0")" && pwd)
for project in src stubs/webservice stubs/explorer; do
  dotnet build "$top/$project" -nologo -v q >/dev/null
done
work="$top/run"
mkdir -p "$work/C:/dravovel_pro" "$work/C:/e-dravovel_printfile"
cp "$top"/src/templates/*.doc "$work/C:/dravovel_pro/"
export MONO_IOMAP=all LANG=en_GB.UTF-8 PATH="$top/stubs/explorer:$PATH"
trap 'kill $(jobs -p) 2>/dev/null' EXIT
if [ -z "$DISPLAY" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 1
fi
mono "$top/stubs/webservice/bin/Debug/net48/webservice.exe" 8080 >/dev/null &
# The program asks the service for the user's details as it loads, so the service must answer first.
for try in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/8080) 2>/dev/null && break; sleep 0.1; done
cd "$work"
mono "$top/src/bin/Debug/net48/WindowsApplication1.exe" "$@"
