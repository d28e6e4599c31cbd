#!/usr/bin/env python3
"""STAND-IN: the invoicing web service that TicketsPOST posts the day's tickets to.

Keeps in memory, for the life of the process, which ticket folios it has invoiced, and answers in
the shapes of TalraVo's PdvOrders_Structures:
  POST /insertarFactura     header token, body a JSON array of tickets (folio, subtotal, iva,
                            total, descuento, fecha, formaPago): one factura for the post and one
                            detalle per ticket; 401 for a token it does not accept, 409 listing the
                            folios already invoiced (then nothing of the post is invoiced).
  POST /obtenerUltimoFolio  the highest ticket folio invoiced so far and the next one.

    python3 stubs/invoicing.py PORT TOKEN [TOKEN ...]     (listens on localhost)
"""
import datetime
import json
import sys
import threading
from decimal import Decimal
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

TOKENS = set()
INVOICED = {}  # ticket folio -> factura folio
FACTURAS = []
LOCK = threading.Lock()


def reply(status, token, data, error=None):
    return status, {"status": status, "error": error, "messages": {"success": status == 200, "token": token, "data": data}}


def insertar_factura(token, tickets):
    with LOCK:
        refused = [t for t in tickets if int(t["folio"]) in INVOICED]
        if refused:
            return reply(409, token, [{"id_eps_factura": str(INVOICED[int(t["folio"])]), "folio": str(t["folio"]),
                                       "fecha_fac": t.get("fecha"), "comentarios": "Folio ya facturado"}
                                      for t in refused], "Folios ya facturados")
        if not tickets:
            return reply(200, token, {"factura": [], "detalles": []})
        number = len(FACTURAS) + 1
        today = datetime.datetime.now().strftime("%Y-%m-%d %H:%M:%S")
        detalles = [{"folio": str(t["folio"]), "fecha_fa": t.get("fecha"),
                     "descrip": "Consumo ticket %s (forma de pago %s)" % (t["folio"], t.get("formaPago")),
                     "precio_pu": t["subtotal"], "iva_total": t["iva"], "precio_pu_con_iva": t["total"]}
                    for t in tickets]
        factura = {"folio": str(number), "fecha_fac": today,
                   "subtotal": sum(Decimal(str(t["subtotal"])) for t in tickets),
                   "iva_tot": sum(Decimal(str(t["iva"])) for t in tickets),
                   "total_fa": sum(Decimal(str(t["total"])) for t in tickets)}
        FACTURAS.append(factura)
        for t in tickets:
            INVOICED[int(t["folio"])] = number
        return reply(200, token, {"factura": [factura], "detalles": detalles})


def ultimo_folio(token):
    with LOCK:
        actual = max(INVOICED, default=0)
    return reply(200, token, {"actual_folio": actual, "siguiente_folio": actual + 1})


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        token = self.headers.get("token", "")
        body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        if token not in TOKENS:
            status, answer = reply(401, token, [], "Token no valido")
        elif self.path == "/insertarFactura":
            try:
                status, answer = insertar_factura(token, json.loads(body or b"[]", parse_float=Decimal))
            except (ValueError, KeyError, TypeError) as error:
                status, answer = reply(400, token, [], "Solicitud no valida: %s" % error)
        elif self.path == "/obtenerUltimoFolio":
            status, answer = ultimo_folio(token)
        else:
            status, answer = reply(404, token, [], "No encontrado")
        data = json.dumps(answer, default=float).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


def main():
    TOKENS.update(sys.argv[2:])
    server = ThreadingHTTPServer(("localhost", int(sys.argv[1])), Handler)
    print("invoicing stand-in on localhost:%s" % sys.argv[1], flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
