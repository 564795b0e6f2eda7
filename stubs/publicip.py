#!/usr/bin/env python3
"""Stand-in for the vendor's public-IP page, http://www.vendor.example/getmyip.asp, which can't be
reached from this machine. It is an HTTP proxy on 127.0.0.1 (port 8088 unless --port says
otherwise) that DBSelector reaches through http_proxy: GET .../getmyip.asp is answered with the
address the caller came from; anything else is not found."""
import argparse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        if not self.path.split('?')[0].lower().endswith('/getmyip.asp'):
            self.send_error(404)
            return
        body = self.client_address[0].encode()
        self.send_response(200)
        self.send_header('Content-Type', 'text/plain')
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == '__main__':
    parser = argparse.ArgumentParser(description=__doc__)
    parser.add_argument('--port', type=int, default=8088)
    ThreadingHTTPServer(('127.0.0.1', parser.parse_args().port), Handler).serve_forever()
