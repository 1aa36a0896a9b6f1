#!/usr/bin/python3
"""Replacement for the two web services NowTunes calls, which cannot be had here: the Amazon item
search (webservices.amazon.co.jp/onca/xml, Operation=ItemSearch) with the images it names, and
Twitter's status update (twitter.com/statuses/update.xml, a POST with basic authentication).
NowTunes reaches it as its HTTP proxy (http_proxy=http://127.0.0.1:PORT; Mono's WebClient and
HttpWebRequest read it from the environment), so the program's fixed addresses land here.

Usage: webservices.py PORT [DATA_DIR]
DATA_DIR (default: this folder) holds
  catalogue.txt  album<TAB>artist<TAB>image file in DATA_DIR/images, one album a line
  users.txt      user<TAB>password, one account a line
  statuses.txt   written here: user<TAB>status for each status posted
"""
import base64
import os
import sys
import urllib.parse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

DATA = sys.argv[2] if len(sys.argv) > 2 else os.path.dirname(os.path.abspath(__file__))


def rows(name):
    path = os.path.join(DATA, name)
    if not os.path.exists(path):
        return []
    with open(path, encoding='utf-8') as f:
        return [line.rstrip('\r\n').split('\t') for line in f if line.strip()]


class Handler(BaseHTTPRequestHandler):
    def answer(self, code, body, ctype='text/xml; charset=UTF-8', headers=()):
        data = body if isinstance(body, bytes) else body.encode('utf-8')
        self.send_response(code)
        self.send_header('Content-Type', ctype)
        self.send_header('Content-Length', str(len(data)))
        for name, value in headers:
            self.send_header(name, value)
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        url = urllib.parse.urlsplit(self.path)
        if url.path == '/onca/xml':
            # the item search: the first album of the catalogue that the keywords name
            keywords = urllib.parse.parse_qs(url.query).get('Keywords', [''])[0].strip('"').lower()
            item = ''
            for album, artist, image in rows('catalogue.txt'):
                if album.lower() in keywords:
                    link = escape('http://%s/images/%s' % (url.netloc, urllib.parse.quote(image)))
                    item = ('<Item><ItemAttributes><Creator Role="アーティスト">%s</Creator><Title>%s</Title></ItemAttributes>'
                            '<SmallImage><URL>%s</URL></SmallImage><MediumImage><URL>%s</URL></MediumImage>'
                            '<LargeImage><URL>%s</URL></LargeImage></Item>') % (escape(artist), escape(album), link, link, link)
                    break
            self.answer(200, '<?xml version="1.0" encoding="UTF-8"?><ItemSearchResponse><Items>%s</Items></ItemSearchResponse>' % item)
        elif url.path.startswith('/images/'):
            path = os.path.join(DATA, 'images', os.path.basename(urllib.parse.unquote(url.path)))
            if os.path.isfile(path):
                with open(path, 'rb') as f:
                    self.answer(200, f.read(), 'image/' + os.path.splitext(path)[1].lstrip('.'))
            else:
                self.answer(404, 'not found', 'text/plain')
        else:
            self.answer(404, 'not found', 'text/plain')

    def do_POST(self):
        url = urllib.parse.urlsplit(self.path)
        body = self.rfile.read(int(self.headers.get('Content-Length', 0))).decode('utf-8', 'replace')
        if url.path != '/statuses/update.xml':
            return self.answer(404, 'not found', 'text/plain')
        user = password = None
        auth = self.headers.get('Authorization', '')
        if auth.startswith('Basic '):
            user, _, password = base64.b64decode(auth[6:]).decode('utf-8', 'replace').partition(':')
        if [user, password] not in rows('users.txt'):
            return self.answer(401, '<error>Could not authenticate you.</error>', headers=[('WWW-Authenticate', 'Basic realm="Twitter API"')])
        status = urllib.parse.parse_qs(body).get('status', [''])[0]
        with open(os.path.join(DATA, 'statuses.txt'), 'a', encoding='utf-8') as f:
            f.write('%s\t%s\n' % (user, status))
        self.answer(200, '<?xml version="1.0" encoding="UTF-8"?><status><text>%s</text><user><screen_name>%s</screen_name></user></status>'
                    % (escape(status), escape(user)))


if __name__ == '__main__':
    ThreadingHTTPServer(('127.0.0.1', int(sys.argv[1])), Handler).serve_forever()
