#!/usr/bin/env python3
"""Stand-in server for the web services the Zenvitor parts and program call (radio directory, music
information service, video site, ...). Every answer is computed from the request and the small
catalogue (catalogue.json, catalogue.py). It listens on 127.0.0.1, port $ZENVITOR_STUB_PORT (8765).

Clients reach it as their HTTP proxy (http_proxy=http://127.0.0.1:PORT; Mono honours it), so the
http:// addresses the code names stay as they are: the request line then holds the absolute URI.
Direct requests work too (Host header). A request for the server's own address (127.0.0.1,
localhost) is matched by path alone, e.g. $ZENVITOR_SERVER/feedback. HTTPS can't be served:
CONNECT gets 405. Anything no service claims gets 404. run.sh starts it and prints the exports.

Adding a service = dropping a file services/<name>.py (loaded at start, in name order) that holds
    ROUTES = [(host, path_prefix, handler), ...]     # host None: any host
    def handler(req): return status, content_type, body[, headers]
A Content-Length in headers replaces the body's own length.
req has method, host (without port), path, query (dict, first values), headers, body (bytes) and
base ("http://" + the host:port the client addressed, for links back to the same service).
body is bytes, str (sent as UTF-8) or a file path (os.PathLike, e.g. pathlib.Path(catalogue.audio_file(t))).
The longest matching path prefix wins; a handler's exception answers 500.
"""
import importlib.util
import os
import shutil
import sys
import traceback
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from types import SimpleNamespace
from urllib.parse import parse_qs, urlsplit

HERE = os.path.dirname(os.path.abspath(__file__))
sys.dont_write_bytecode = True  # no __pycache__ in the work tree
OWN_HOSTS = ("127.0.0.1", "localhost")


def load_routes():
    sys.path.insert(0, HERE)
    routes = []
    folder = os.path.join(HERE, "services")
    for name in sorted(n for n in os.listdir(folder) if n.endswith(".py")):
        spec = importlib.util.spec_from_file_location("services." + name[:-3], os.path.join(folder, name))
        module = importlib.util.module_from_spec(spec)
        spec.loader.exec_module(module)
        routes += module.ROUTES
    return sorted(routes, key=lambda r: -len(r[1]))


ROUTES = []


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlsplit(self.path)
        netloc = url.netloc or self.headers.get("Host", "")
        host = netloc.rsplit(":", 1)[0].lower()
        length = int(self.headers.get("Content-Length") or 0)
        req = SimpleNamespace(method=self.command, host=host, path=url.path or "/", headers=self.headers,
                              query={k: v[0] for k, v in parse_qs(url.query, keep_blank_values=True).items()},
                              body=self.rfile.read(length) if length else b"", base="http://" + netloc)
        own = host in OWN_HOSTS
        route = next((r for r in ROUTES if (own or r[0] in (None, host)) and req.path.startswith(r[1])), None)
        try:
            answer = route[2](req) if route else (404, "text/plain", "No stand-in for %s%s\n" % (host, req.path))
        except Exception:
            traceback.print_exc()
            answer = (500, "text/plain", "Stand-in error\n")
        self.answer(*answer)

    do_POST = do_HEAD = do_PUT = do_DELETE = do_GET

    def do_CONNECT(self):
        self.answer(405, "text/plain", "HTTPS is not served by the stand-in\n")

    def answer(self, status, content_type, body, headers=None):
        if isinstance(body, str):
            body = body.encode("utf-8")
        size = os.path.getsize(body) if isinstance(body, os.PathLike) else len(body or b"")
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        headers = dict(headers or {})
        self.send_header("Content-Length", headers.pop("Content-Length", str(size)))
        for key, value in headers.items():
            self.send_header(key, value)
        self.end_headers()
        if self.command == "HEAD" or not body:
            return
        if isinstance(body, os.PathLike):
            with open(body, "rb") as f:
                shutil.copyfileobj(f, self.wfile)
        else:
            self.wfile.write(body)


if __name__ == "__main__":
    ROUTES.extend(load_routes())
    port = int(os.environ.get("ZENVITOR_STUB_PORT") or 8765)
    server = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    print("Zenvitor stand-in server on http://127.0.0.1:%d" % port, flush=True)
    server.serve_forever()
