# Sourced by test.sh and start.sh: builds the stand-ins, brings up what the program needs here and
# sets the environment that points it at them.
#   stubs/ndi        NDI runtime stand-in (libndi.so), found through LD_LIBRARY_PATH
#   stubs/caffeinate macOS caffeinate stand-in, found through PATH
#   stubs/pulse      the real PulseAudio with the "Loopback" null sink
#   stubs/updates    update-server stand-in, reached through http_proxy, answering over https
#   stubs/firewall   Windows Firewall COM stand-in, built by the command that needs it
STUBS="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
gcc -shared -fPIC -O2 -o "$STUBS/ndi/libndi.so" "$STUBS/ndi/ndi.c" -lpthread
export PATH="$STUBS:$PATH"
export LD_LIBRARY_PATH="$STUBS/ndi${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export PULSE_SERVER=unix:/var/run/pulse/native
sh "$STUBS/pulse/up.sh"
export UPDATE_STANDIN_PORT="${UPDATE_STANDIN_PORT:-8765}"
export UPDATE_STANDIN_FILE="${UPDATE_STANDIN_FILE:-$STUBS/updates/version.xml}"
# Set as http_proxy on the program and the test run alone, never on restore or build: NuGet would
# send its requests through it.
export UPDATE_STANDIN_PROXY="http://127.0.0.1:$UPDATE_STANDIN_PORT"
# The stand-in's certificate for updates.example (no CA: it vouches for that name alone), made once
# and trusted by this user's Mono, not by the system.
if [ ! -f "$STUBS/updates/cert.pem" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=updates.example \
        -addext subjectAltName=DNS:updates.example -addext basicConstraints=critical,CA:FALSE \
        -keyout "$STUBS/updates/key.pem" -out "$STUBS/updates/cert.pem" 2>/dev/null
fi
# cert-sync names its BTLS entry by subject hash, so an earlier certificate for the same name (another
# clone's) would take the new one's file with it when cert-sync removes it: drop that file first.
rm -f "${XDG_CONFIG_HOME:-$HOME/.config}/.mono/new-certs/Trust/$(openssl x509 -hash -noout -in "$STUBS/updates/cert.pem").0"
cert-sync --user --quiet "$STUBS/updates/cert.pem"
# This checkout's stand-in takes the port: an earlier one (another checkout's, with its certificate
# and version file) is stopped first.
pidfile="/tmp/update-standin-$UPDATE_STANDIN_PORT.pid"
pkill -F "$pidfile" -f updates/server.py 2>/dev/null && pidwait -F "$pidfile" -f updates/server.py 2>/dev/null
nohup python3 "$STUBS/updates/server.py" >/dev/null 2>&1 &
echo $! > "$pidfile"
sleep 1
