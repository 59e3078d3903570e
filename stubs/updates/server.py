#!/usr/bin/env python3
# A stand-in for the program's update server, not the real thing: an HTTP proxy on
# 127.0.0.1:${UPDATE_STANDIN_PORT:-8765} that the program reaches as its HTTP proxy
# (http_proxy=http://127.0.0.1:8765). The version file's address is https, so the program asks for
# a tunnel (CONNECT); the stand-in answers it as the update server itself, over TLS with cert.pem
# and key.pem beside this script (made by env.sh for updates.example and trusted by this user's
# Mono). Every GET in the tunnel, whatever path it asks for, is answered with the version file
# $UPDATE_STANDIN_FILE (default version.xml beside this script), read at each request so it can be
# edited while the program runs; 404 when the file is missing. A plain, unencrypted GET gets 404:
# the update server is not served over http.
import os
import ssl
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

HERE = os.path.dirname(os.path.abspath(__file__))
PORT = int(os.environ.get("UPDATE_STANDIN_PORT", "8765"))
TLS = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
TLS.load_cert_chain(os.path.join(HERE, "cert.pem"), os.path.join(HERE, "key.pem"))


class Handler(BaseHTTPRequestHandler):
    def do_CONNECT(self):
        self.send_response(200)
        self.end_headers()
        self.connection = TLS.wrap_socket(self.connection, server_side=True)
        self.rfile = self.connection.makefile("rb")
        self.wfile = self.connection.makefile("wb")
        self.handle_one_request()
        self.close_connection = True

    def do_GET(self):
        path = os.environ.get("UPDATE_STANDIN_FILE") or os.path.join(HERE, "version.xml")
        try:
            with open(path, "rb") as f:
                body = f.read()
        except OSError:
            body = None
        if body is None or not isinstance(self.connection, ssl.SSLSocket):
            self.send_error(404)
            return
        self.send_response(200)
        self.send_header("Content-Type", "text/xml")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)
        self.wfile.flush()

    def log_message(self, format, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", PORT), Handler).serve_forever()
