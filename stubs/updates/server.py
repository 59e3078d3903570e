#!/usr/bin/env python3
# A stand-in for the program's update server, not the real thing: an HTTP server on
# 127.0.0.1:${UPDATE_STANDIN_PORT:-8765} that the program reaches as its HTTP proxy
# (http_proxy=http://127.0.0.1:8765). Every GET, whatever URL it asks for, is answered with the
# version file $UPDATE_STANDIN_FILE (default version.xml beside this script), read at each
# request so it can be edited while the program runs; 404 when the file is missing.
import os
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

HERE = os.path.dirname(os.path.abspath(__file__))
PORT = int(os.environ.get("UPDATE_STANDIN_PORT", "8765"))


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        path = os.environ.get("UPDATE_STANDIN_FILE") or os.path.join(HERE, "version.xml")
        try:
            with open(path, "rb") as f:
                body = f.read()
        except OSError:
            self.send_error(404)
            return
        self.send_response(200)
        self.send_header("Content-Type", "text/xml")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, format, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", PORT), Handler).serve_forever()
