#!/usr/bin/env python3
"""HTTPS side of the UMA archive stand-in, on 127.0.0.1:443. It answers the calls that the add-in
makes and nothing else (404): the start page, /getuserdbinfo, the JSON commands login, noop and logout of
/spcgi.cgi, and /getdocument.cgi, which hands out a message of the session's user from Dovecot. Every answer
begins with "success": the add-in reads a value up to the next comma."""
import imaplib, json, os, re, secrets, ssl, sys, threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs

RUN = sys.argv[1]
sessions = {}  # session id -> {"user", "password", "token"}
lock = threading.Lock()


def imap_login(user, password):
    ctx = ssl.create_default_context()
    ctx.check_hostname = False
    ctx.verify_mode = ssl.CERT_NONE
    conn = imaplib.IMAP4_SSL("127.0.0.1", 993, ssl_context=ctx)
    conn.login(user, password)
    return conn


def parse_body(text):
    """Proper JSON, or JavaScript object text whose keys are bare words."""
    try:
        return json.loads(text)
    except ValueError:
        quoted = re.sub(r'"(?:[^"\\]|\\.)*"|([A-Za-z_]\w*)(?=\s*:)',
                        lambda m: '"%s"' % m.group(1) if m.group(1) else m.group(0), text)
        return json.loads(quoted)


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body, ctype="application/json"):
        data = body if isinstance(body, bytes) else body.encode()
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        url = urlsplit(self.path)
        if url.path == "/" and parse_qs(url.query).get("outlook") == ["1"]:
            self.answer(200, "<html><body>UMA</body></html>", "text/html")
        elif url.path == "/getuserdbinfo":
            self.answer(200, json.dumps({"userdb": os.environ.get("UMA_USERDB", "LOCAL"), "tenantid": "",
                                         "clientid": "", "authtype": os.environ.get("UMA_AUTHTYPE", "")}))
        else:
            self.answer(404, "not found", "text/plain")

    def do_POST(self):
        url = urlsplit(self.path)
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0)).decode("utf-8")
        if url.path == "/spcgi.cgi":
            self.spcgi(parse_body(body))
        elif url.path == "/getdocument.cgi":
            self.getdocument({k: v[0] for k, v in parse_qs(url.query, keep_blank_values=True).items()})
        else:
            self.answer(404, "not found", "text/plain")

    def spcgi(self, request):
        name, sid = request.get("command"), request.get("sessionid", "")
        if name == "login":
            args = request.get("arguments", {})
            try:
                imap_login(args.get("username", ""), args.get("password", "")).logout()
            except imaplib.IMAP4.error:
                return self.answer(200, '{"success":false,"error":"wrong credentials"}')
            sid, token = secrets.token_hex(16), secrets.token_hex(16)
            with lock:
                sessions[sid] = {"user": args["username"], "password": args["password"], "token": token}
            self.answer(200, '{"success":true,"sessionid":"%s","token":"%s"}' % (sid, token))
        elif name == "noop":
            self.answer(200, '{"success":%s,"sessionid":"%s"}' % ("true" if sid in sessions else "false", sid))
        elif name == "logout":
            with lock:
                live = sessions.pop(sid, None) is not None
            self.answer(200, '{"success":%s,"sessionid":"%s"}' % ("true" if live else "false", sid))
        else:
            self.answer(200, '{"success":false,"error":"unknown command"}')

    def getdocument(self, query):
        session = sessions.get(query.get("sessionid", ""))
        if session is None or query.get("token") != session["token"] or query.get("command") != "getemail":
            return self.answer(404, "not found", "text/plain")
        conn = imap_login(session["user"], session["password"])
        try:
            status, _ = conn.select('"%s"' % query.get("folder", ""), readonly=True)
            found = conn.uid("FETCH", query.get("uid", ""), "(RFC822)")[1] if status == "OK" else []
        finally:
            conn.logout()
        message = next((part[1] for part in found if isinstance(part, tuple)), None)
        if message is None:
            return self.answer(404, "not found", "text/plain")
        self.answer(200, message, "message/rfc822")


server = ThreadingHTTPServer(("127.0.0.1", 443), Handler)
context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.load_cert_chain(os.path.join(RUN, "cert.pem"), os.path.join(RUN, "key.pem"))
server.socket = context.wrap_socket(server.socket, server_side=True)
server.serve_forever()
