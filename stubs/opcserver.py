#!/usr/bin/env python3
"""Stand-in for a machine's OPC XML-DA 1.0 server (the host ProRead's OPC mode reads from).

A small SOAP server on 127.0.0.1 answering the one call the client makes, Read
(SOAPAction http://opcfoundation.org/webservices/XMLDA/1.0/Read), at path /OPCXMLDA.
Item values come from a JSON file {"ItemName": value, ...} re-read on every request, so a
test or a trial changes them by rewriting the file. An item with no value comes back with
ResultID E_UNKNOWNITEMNAME and no Value, plus an Errors entry, as the spec's reply does.
Timestamps are the current time.

    python3 opcserver.py --values FILE [--port 8087]
"""
import argparse
import json
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.etree import ElementTree as ET
from xml.sax.saxutils import escape, quoteattr

DA = "http://opcfoundation.org/webservices/XMLDA/1.0/"
SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
PATH = "/OPCXMLDA"
VALUES = None


def now():
    return datetime.now().astimezone().isoformat(timespec="milliseconds")


def load_values():
    try:
        with open(VALUES, encoding="utf-8") as f:
            return json.load(f)
    except (OSError, ValueError):
        return {}


def typed(value):
    if isinstance(value, bool):
        return "xsd:boolean", "true" if value else "false"
    if isinstance(value, int):
        return "xsd:int", str(value)
    if isinstance(value, float):
        return "xsd:double", repr(value)
    return "xsd:string", str(value)


def attrs(pairs):
    return "".join(" %s=%s" % (k, quoteattr(v)) for k, v in pairs if v is not None)


def read_reply(read, rcv_time):
    opts = read.find("{%s}Options" % DA)
    opts = opts.attrib if opts is not None else {}
    flag = lambda name, default="false": opts.get(name, default) == "true"
    item_list = read.find("{%s}ItemList" % DA)
    list_path = item_list.get("ItemPath") if item_list is not None else None
    requested = item_list.findall("{%s}Items" % DA) if item_list is not None else []
    values = load_values()
    items, errors = [], []
    for req in requested:
        name = req.get("ItemName", "")
        head = [("ItemPath", (req.get("ItemPath") or list_path) if flag("ReturnItemPath") else None),
                ("ItemName", name if flag("ReturnItemName") else None),
                ("ClientItemHandle", req.get("ClientItemHandle"))]
        if name in values and values[name] is not None:
            xsd_type, text = typed(values[name])
            head.append(("Timestamp", now() if flag("ReturnItemTime") else None))
            items.append('<Items%s><Value xsi:type="%s">%s</Value><Quality /></Items>'
                         % (attrs(head), xsd_type, escape(text)))
        else:
            head.append(("ResultID", "da:E_UNKNOWNITEMNAME"))
            items.append('<Items%s><Quality QualityField="bad" /></Items>' % attrs(head))
            if "da:E_UNKNOWNITEMNAME" not in [e[0] for e in errors]:
                errors.append(("da:E_UNKNOWNITEMNAME", "The item name is not known to the server."))
    result = attrs([("RcvTime", rcv_time), ("ReplyTime", now()),
                    ("ClientRequestHandle", opts.get("ClientRequestHandle")),
                    ("RevisedLocaleID", "en"), ("ServerState", "running")])
    errs = "".join('<Errors ID="%s">%s</Errors>'
                   % (eid, "<Text>%s</Text>" % escape(text) if flag("ReturnErrorText", "true") else "")
                   for eid, text in errors)
    return ('<ReadResponse xmlns="%s" xmlns:da="%s"><ReadResult%s /><RItemList>%s</RItemList>%s</ReadResponse>'
            % (DA, DA, result, "".join(items), errs))


def fault(text):
    return '<soap:Fault><faultcode>soap:Client</faultcode><faultstring>%s</faultstring></soap:Fault>' % escape(text)


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        rcv_time = now()
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        status = 200
        if self.path.split("?")[0] != PATH:
            status, inner = 404, fault("No service at " + self.path)
        else:
            try:
                read = ET.fromstring(body).find("{%s}Body/{%s}Read" % (SOAP, DA))
                if read is None:
                    status, inner = 500, fault("Only Read is served.")
                else:
                    inner = read_reply(read, rcv_time)
            except ET.ParseError as e:
                status, inner = 500, fault("Bad request: %s" % e)
        out = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s" '
               'xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">'
               '<soap:Body>%s</soap:Body></soap:Envelope>' % (SOAP, inner)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(out)))
        self.end_headers()
        self.wfile.write(out)


def main():
    global VALUES
    ap = argparse.ArgumentParser(description="OPC XML-DA server stand-in (Read only).")
    ap.add_argument("--values", required=True, help='JSON file {"ItemName": value}, re-read on every request')
    ap.add_argument("--port", type=int, default=8087)
    args = ap.parse_args()
    VALUES = args.values
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    print("OPC XML-DA stand-in on http://127.0.0.1:%d%s" % (args.port, PATH), flush=True)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
