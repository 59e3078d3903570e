#!/bin/sh
# Brings up the real PulseAudio host in system mode with the loopback of system.pa, and a
# low-latency parec on its monitor that keeps it from idling. Does nothing when it is up.
export PULSE_SERVER=unix:/var/run/pulse/native
if ! pactl info >/dev/null 2>&1; then
    # The daemon reads its script as its own user, who may not enter this folder: it gets a copy.
    script=$(mktemp /tmp/loopback-XXXXXX.pa) && cp "$(dirname "$0")/system.pa" "$script" && chmod 644 "$script"
    pulseaudio --system --daemonize=yes --disallow-exit --exit-idle-time=-1 -n -F "$script" 2>/dev/null
    for i in 1 2 3 4 5 6 7 8 9 10; do pactl info >/dev/null 2>&1 && break; sleep 0.5; done
    rm -f "$script"
    nohup parec --latency-msec=20 -d loopback.monitor >/dev/null 2>&1 &
fi
