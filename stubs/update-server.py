#!/usr/bin/env python3
"""Stand-in für den Update-Server von LantaFen (www.update-server.example), den diese Rechner nicht erreichen.
Liefert ORDNER über HTTP auf 127.0.0.1:PORT aus (GET und HEAD, mit Last-Modified), auch an Anfragen, die ihn als Proxy
erreichen (GET http://www.update-server.example/update/update.txt): das Programm findet ihn über
http_proxy=http://127.0.0.1:PORT.  Aufruf: update-server.py ORDNER PORT"""
import functools, http.server, sys, urllib.parse


class Handler(http.server.SimpleHTTPRequestHandler):
    def translate_path(self, path):
        return super().translate_path(urllib.parse.urlsplit(path).path)


folder, port = sys.argv[1], int(sys.argv[2])
http.server.ThreadingHTTPServer(("127.0.0.1", port), functools.partial(Handler, directory=folder)).serve_forever()
