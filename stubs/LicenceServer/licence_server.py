#!/usr/bin/env python3
"""Stand-in for the licence server that online activation and deactivation call
(Sink's Online_Activate_String + request code). It listens on 127.0.0.1 only and never
activates anything: it reads the request code and refuses it with a 4-character code that
SuiteActivation's rescString turns into a message:
  1003  the request code is not a 96-digit hexadecimal request code
  1004  the serial key in the request is not one this server knows (it knows none)
Usage: python3 licence_server.py [port]   (port 8642 by default)"""
import re
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import parse_qs, urlparse

REQUEST_CODE = re.compile(r"^[0-9A-Fa-f]{96}$")


class RefusingHandler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlparse(self.path)
        if url.path not in ("/activate", "/deactivate"):
            self.send_error(404)
            return
        code = parse_qs(url.query).get("code", [""])[0]
        answer = "1004" if REQUEST_CODE.match(code) else "1003"
        body = answer.encode("ascii")
        self.send_response(200)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8642
    server = HTTPServer(("127.0.0.1", port), RefusingHandler)
    print("licence server stand-in on 127.0.0.1:%d" % port, flush=True)
    server.serve_forever()
