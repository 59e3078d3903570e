#!/bin/bash
# Starts the program here with what it needs from stubs/: on $DISPLAY, or on a new Xvfb (:99) when
# none is set.
cd "$(dirname "$0")"
source stubs/env.sh
out=dortaTor/bin/Debug/net48
dotnet build dortaTor -v q -nologo || exit 1
dotnet build stubs/firewall -o "$out" -v q -nologo || exit 1
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
    sleep 1
    echo "Xvfb on :99 (screenshot: import -display :99 -window root shot.png)"
fi
http_proxy="$UPDATE_STANDIN_PROXY" exec mono "$out/dortaTor.exe"
