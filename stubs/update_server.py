#!/usr/bin/env python3
"""Stand-in for the vendor's hosts, for running and testing PmsUpdater on a machine without them.

An HTTP forward proxy on 127.0.0.1: point http_proxy at it and every host the program asks for
(the internet check, the update sources, the two SOAP web services) is answered from a root
folder:
  GET/HEAD http://<host>/<path>   the file <root>/<host>/<path>; an existing folder answers 200
                                  with an empty body; anything else 404.
  POST <...>.asmx (SOAP 1.1)      AutoUpdaterCredentialjk: the non-blank lines of
                                  <root>/credentials.txt; SendMail: the mail is stored under
                                  <root>/mail/; GetProdID: the licence lookup, which this
                                  stand-in always refuses ("INVALID"); anything else a fault.

Usage: update_server.py PORT ROOT (PORT 0 takes a free port; the port is printed when listening)
"""
import html
import os
import re
import sys
import threading
import time
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import unquote, urlsplit

ROOT = ""
MAIL_LOCK = threading.Lock()
SOAP = ('<?xml version="1.0" encoding="utf-8"?>'
        '<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/" '
        'xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" '
        'xmlns:xsd="http://www.w3.org/2001/XMLSchema"><soap:Body>{}</soap:Body></soap:Envelope>')


def soap_value(body, name):
    match = re.search(r'<(?:\w+:)?%s(?:\s[^>]*)?>(.*?)</(?:\w+:)?%s>' % (name, name), body, re.S)
    return html.unescape(match.group(1)) if match else ""


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def local_path(self):
        parts = urlsplit(self.path)
        host = (parts.hostname or self.headers.get("Host", "").split(":")[0]).lower()
        relative = unquote(parts.path).lstrip("/")
        full = os.path.realpath(os.path.join(ROOT, host, relative))
        return full if full.startswith(os.path.realpath(ROOT) + os.sep) else None

    def answer(self, status, body=b"", content_type="application/octet-stream", send_body=True):
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        if send_body:
            self.wfile.write(body)

    def serve_file(self, send_body):
        path = self.local_path()
        if path and os.path.isfile(path):
            with open(path, "rb") as f:
                self.answer(200, f.read(), send_body=send_body)
        elif path and os.path.isdir(path):
            self.answer(200, send_body=send_body)
        else:
            self.answer(404, send_body=send_body)

    def do_GET(self):
        self.serve_file(True)

    def do_HEAD(self):
        self.serve_file(False)

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", "0"))).decode("utf-8", "replace")
        action = self.headers.get("SOAPAction", "").strip('"').rsplit("/", 1)[-1]
        if action == "AutoUpdaterCredentialjk":
            lines = []
            path = os.path.join(ROOT, "credentials.txt")
            if os.path.isfile(path):
                with open(path, encoding="utf-8") as f:
                    lines = [line.strip() for line in f if line.strip()]
            items = "".join("<string>%s</string>" % html.escape(line) for line in lines)
            result = ('<AutoUpdaterCredentialjkResponse xmlns="http://tempuri.org/">'
                      '<AutoUpdaterCredentialjkResult>%s</AutoUpdaterCredentialjkResult>'
                      '</AutoUpdaterCredentialjkResponse>' % items)
        elif action == "SendMail":
            folder = os.path.join(ROOT, "mail")
            with MAIL_LOCK:
                os.makedirs(folder, exist_ok=True)
                name = os.path.join(folder, "%d-%d.txt" % (time.time_ns(), len(os.listdir(folder))))
                with open(name, "w", encoding="utf-8") as f:
                    f.write("To: %s\nSubject: %s\n\n%s" % (soap_value(body, "toAddress"),
                                                            soap_value(body, "subject"),
                                                            soap_value(body, "body")))
            result = '<SendMailResponse xmlns="http://tempuri.org/" />'
        elif action == "GetProdID":
            result = ('<GetProdIDResponse xmlns="http://tempuri.org/">'
                      '<GetProdIDResult>INVALID</GetProdIDResult></GetProdIDResponse>')
        else:
            fault = ('<soap:Fault><faultcode>soap:Client</faultcode>'
                     '<faultstring>Unknown action: %s</faultstring></soap:Fault>' % html.escape(action))
            self.answer(500, SOAP.format(fault).encode(), "text/xml; charset=utf-8")
            return
        self.answer(200, SOAP.format(result).encode(), "text/xml; charset=utf-8")

    def log_message(self, format, *args):
        sys.stderr.write("update_server: %s\n" % (format % args))


def main():
    global ROOT
    port, ROOT = int(sys.argv[1]), os.path.abspath(sys.argv[2])
    server = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    server.daemon_threads = True
    print(server.server_address[1], flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
