#!/usr/bin/env python3
"""Stand-in for LantaFen's update server (www.update-server.example), which these machines can't reach.
Serves FOLDER over HTTP on 127.0.0.1:PORT (GET and HEAD, with Last-Modified), also to requests that reach
it as a proxy (GET http://www.update-server.example/update/update.txt), so the program finds it through
http_proxy=http://127.0.0.1:PORT.  Usage: update-server.py FOLDER PORT"""
import functools, http.server, sys, urllib.parse


class Handler(http.server.SimpleHTTPRequestHandler):
    def translate_path(self, path):
        return super().translate_path(urllib.parse.urlsplit(path).path)


folder, port = sys.argv[1], int(sys.argv[2])
http.server.ThreadingHTTPServer(("127.0.0.1", port), functools.partial(Handler, directory=folder)).serve_forever()
