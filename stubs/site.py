"""Stand-in for the update site http://www.updates.example/: serves FOLDER on 127.0.0.1:PORT.
With http_proxy=http://127.0.0.1:PORT, Mono sends the absolute URL; only its path is used.
PUT stores the request body at that path under FOLDER, once Basic credentials USER and
PASSWORD are given (without them, it answers 401 with a Basic challenge).
Usage: python3 site.py PORT FOLDER [USER PASSWORD]"""
import base64
import os
import sys
from http.server import HTTPServer, SimpleHTTPRequestHandler
from urllib.parse import urlsplit

PORT, FOLDER = int(sys.argv[1]), os.path.abspath(sys.argv[2])
CREDENTIALS = ":".join(sys.argv[3:5]) if len(sys.argv) > 4 else None


class Site(SimpleHTTPRequestHandler):
    def __init__(self, *args, **kwargs):
        super().__init__(*args, directory=FOLDER, **kwargs)

    def translate_path(self, path):
        return super().translate_path(urlsplit(path).path)

    def reply(self, status, text, *headers):
        body = text.encode()
        self.send_response(status)
        for name, value in headers:
            self.send_header(name, value)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_PUT(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        given = self.headers.get("Authorization", "")
        if CREDENTIALS is None or given != "Basic " + base64.b64encode(CREDENTIALS.encode()).decode():
            self.reply(401, "Unauthorized", ("WWW-Authenticate", 'Basic realm="updates"'))
            return
        target = self.translate_path(self.path)
        os.makedirs(os.path.dirname(target), exist_ok=True)
        with open(target, "wb") as stored:
            stored.write(body)
        self.reply(201, f"Stored {len(body)} bytes at {urlsplit(self.path).path}")


HTTPServer(("127.0.0.1", PORT), Site).serve_forever()
