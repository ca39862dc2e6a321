#!/usr/bin/env python3
# Stand-in for the master update web servers that PELSANIA reads (the list XML
# http://masterupdate.example/home/RunMaspatchList.xml and the workbooks under
# http://updates.example/MasterUpdate/...): a plain HTTP server on this machine's loopback that
# serves files from one folder by the address's path, whatever the host, with Last-Modified.
# The program reaches it as its proxy: http_proxy=http://127.0.0.1:PORT (Mono's WebRequest
# honours it). Usage: serve.py FOLDER [PORT]; PORT 0 (the default) takes a free port. The first
# line printed is the port.
import http.server, os, sys, urllib.parse
folder = os.path.abspath(sys.argv[1])
port = int(sys.argv[2]) if len(sys.argv) > 2 else 0

class Handler(http.server.SimpleHTTPRequestHandler):
    def __init__(self, *a, **kw):
        super().__init__(*a, directory=folder, **kw)
    def translate_path(self, path):
        # a proxy request names the whole address: keep its path only
        return super().translate_path(urllib.parse.urlsplit(path).path or "/")
    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.requestline, args[1] if len(args) > 1 else ""))

server = http.server.ThreadingHTTPServer(("127.0.0.1", port), Handler)
print(server.server_address[1], flush=True)
server.serve_forever()
