#!/usr/bin/env python3
"""STAND-IN: SQL Server, for the point-of-sale database (these machines cannot run SQL Server).

Speaks just enough TDS 7.4 for Mono's SqlClient (login without encryption, SQL batches and
sp_executesql with parameters) and runs the statements on an SQLite file that holds the point of
sale's tables PdvPlu and PdvTicket, created when the file is new. T-SQL is brought to SQLite by
dropping dbo. prefixes, LEN( -> LENGTH( and @name -> :name.

    python3 stubs/sqlserver.py PORT [SQLITE_FILE]     (listens on 127.0.0.1; file: pdv.sqlite)
"""
import datetime
import re
import socketserver
import sqlite3
import struct
import sys

SCHEMA = """
CREATE TABLE IF NOT EXISTS PdvPlu (Pdvplu_cve NVARCHAR(20) PRIMARY KEY, Pdvplu_noml NVARCHAR(60));
CREATE TABLE IF NOT EXISTS PdvTicket (PdvTicket_folio INT PRIMARY KEY, PdvTicket_fecha DATETIME,
  PdvTicket_subtotal MONEY, PdvTicket_iva MONEY, PdvTicket_total MONEY, PdvTicket_descuento MONEY,
  PdvTicket_plu NVARCHAR(20));
"""
COLLATION = bytes.fromhex("0904d00034")
EPOCH = datetime.datetime(1900, 1, 1)
DB_FILE = "pdv.sqlite"


def us_varchar(text, size=1):
    data = text.encode("utf-16-le")
    return (struct.pack("<B", len(text)) if size == 1 else struct.pack("<H", len(text))) + data


def done(status=0, curcmd=0xC1, count=0, token=0xFD):
    return struct.pack("<BHHQ", token, status, curcmd, count)


def to_sqlite(sql):
    sql = re.sub(r"\[?dbo\]?\.", "", sql, flags=re.I)
    sql = re.sub(r"\bLEN\s*\(", "LENGTH(", sql, flags=re.I)
    return re.sub(r"@(\w+)", r":\1", sql)


def split_statements(sql):
    parts, current, quoted = [], "", False
    for ch in sql:
        if ch == "'":
            quoted = not quoted
        if ch == ";" and not quoted:
            parts.append(current)
            current = ""
        else:
            current += ch
    parts.append(current)
    return [p.strip() for p in parts if p.strip()]


class Reader:
    def __init__(self, data, pos=0):
        self.data, self.pos = data, pos

    def take(self, n):
        self.pos += n
        return self.data[self.pos - n:self.pos]

    def unpack(self, fmt):
        return struct.unpack(fmt, self.take(struct.calcsize(fmt)))[0]

    def param(self):
        """One RPC parameter: name, status, type info and value."""
        name = self.take(self.unpack("<B") * 2).decode("utf-16-le").lstrip("@")
        self.take(1)
        kind = self.unpack("<B")
        if kind == 0xE7:
            self.take(7)
            size = self.unpack("<H")
            return name, None if size == 0xFFFF else self.take(size).decode("utf-16-le")
        if kind == 0x63:
            self.take(9)
            return name, self.take(self.unpack("<I")).decode("utf-16-le")
        if kind in (0x6C, 0x6A):
            self.take(3)
            scale = self.data[self.pos - 1]
            size = self.unpack("<B")
            if size == 0:
                return name, None
            sign, magnitude = self.unpack("<B"), int.from_bytes(self.take(size - 1), "little")
            return name, (1 if sign else -1) * magnitude / 10 ** scale
        self.take(1)
        size = self.unpack("<B")
        raw = self.take(size)
        if size == 0:
            return name, None
        if kind == 0x6F:
            days, ticks = struct.unpack("<iI", raw)
            value = EPOCH + datetime.timedelta(days=days, milliseconds=round(ticks * 10 / 3))
            return name, value.isoformat(" ", "milliseconds").replace(".000", "")
        if kind == 0x6D:
            return name, struct.unpack("<d" if size == 8 else "<f", raw)[0]
        return name, int.from_bytes(raw, "little", signed=True)


def column(values):
    """Type info and value encoder for a result column, chosen from the values it holds."""
    present = [v for v in values if v is not None]
    if present and all(isinstance(v, datetime.datetime) for v in present):
        def enc(v):
            delta = v - EPOCH
            return struct.pack("<BiI", 8, delta.days, round((delta.seconds + delta.microseconds / 1e6) * 300))
        return b"\x6f\x08", enc
    if present and all(isinstance(v, (int, float)) for v in present):
        if all(isinstance(v, int) for v in present):
            return b"\x26\x08", lambda v: struct.pack("<Bq", 8, v)
        return b"\x6d\x08", lambda v: struct.pack("<Bd", 8, float(v))

    def text(v):
        data = str(v).encode("utf-16-le")
        return struct.pack("<H", len(data)) + data
    return b"\xe7\x40\x1f" + COLLATION, text


def parse_datetime(raw):
    return datetime.datetime.fromisoformat(raw.decode().replace("T", " "))


class TdsHandler(socketserver.BaseRequestHandler):
    def read_message(self):
        kind, payload = None, b""
        while True:
            header = self.recv_exact(8)
            if not header:
                return None, None
            kind, status, length = struct.unpack(">BBH", header[:4])
            payload += self.recv_exact(length - 8)
            if status & 0x01:
                return kind, payload

    def recv_exact(self, n):
        data = b""
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                return b""
            data += chunk
        return data

    def send(self, payload):
        chunks = [payload[i:i + 4088] for i in range(0, len(payload), 4088)] or [b""]
        for i, chunk in enumerate(chunks):
            last = 0x01 if i == len(chunks) - 1 else 0x00
            self.request.sendall(struct.pack(">BBHHBB", 0x04, last, len(chunk) + 8, 0, 1, 0) + chunk)

    def handle(self):
        db = sqlite3.connect(DB_FILE, isolation_level=None, detect_types=sqlite3.PARSE_DECLTYPES)
        while True:
            kind, payload = self.read_message()
            if kind is None:
                break
            if kind == 0x12:
                self.send(bytes.fromhex("000010000601001600010400170001ff" "0b00083400000200"))
            elif kind == 0x10:
                env = b"\x07" + b"\x05" + COLLATION + b"\x00"
                ack = b"\x01" + bytes.fromhex("74000004") + us_varchar("") + bytes.fromhex("0b000834")
                self.send(b"\xe3" + struct.pack("<H", len(env)) + env + b"\xad" + struct.pack("<H", len(ack)) + ack + done())
            elif kind == 0x01:
                skip = struct.unpack("<I", payload[:4])[0]
                self.send(self.execute(db, payload[skip:].decode("utf-16-le"), {}))
            elif kind == 0x03:
                reader = Reader(payload, struct.unpack("<I", payload[:4])[0] + 6)
                sql = reader.param()[1]
                reader.param()
                params = {}
                while reader.pos < len(payload):
                    name, value = reader.param()
                    params[name] = value
                self.send(self.execute(db, sql, params))
            else:
                self.send(done(status=0x20))
        db.close()

    def execute(self, db, sql, params):
        out = b""
        try:
            statements = split_statements(to_sqlite(sql))
            for i, statement in enumerate(statements):
                more = 0x01 if i < len(statements) - 1 else 0x00
                cursor = db.execute(statement, params)
                if cursor.description is None:
                    out += done(0x10 | more, 0xC3, max(cursor.rowcount, 0))
                    continue
                rows = cursor.fetchall()
                columns = [column([row[i] for row in rows]) for i in range(len(cursor.description))]
                out += b"\x81" + struct.pack("<H", len(columns))
                for (type_info, _), desc in zip(columns, cursor.description):
                    out += struct.pack("<IH", 0, 0x0001) + type_info + us_varchar(desc[0])
                for row in rows:
                    out += b"\xd1" + b"".join(b"\x00" if v is None and t[0] != 0xE7 else b"\xff\xff" if v is None
                                             else enc(v) for v, (t, enc) in zip(row, columns))
                out += done(0x10 | more, 0xC1, len(rows))
        except sqlite3.Error as error:
            message = us_varchar(str(error), 2)
            body = struct.pack("<iBB", 50000, 1, 16) + message + us_varchar("sqlserver-standin") + us_varchar("") + struct.pack("<i", 1)
            out += b"\xaa" + struct.pack("<H", len(body)) + body + done(0x02)
        return out


def main():
    global DB_FILE
    port = int(sys.argv[1])
    DB_FILE = sys.argv[2] if len(sys.argv) > 2 else DB_FILE
    sqlite3.register_converter("DATETIME", parse_datetime)
    with sqlite3.connect(DB_FILE) as db:
        db.executescript(SCHEMA)
    socketserver.ThreadingTCPServer.allow_reuse_address = True
    socketserver.ThreadingTCPServer.daemon_threads = True
    with socketserver.ThreadingTCPServer(("127.0.0.1", port), TdsHandler) as server:
        print("SQL Server stand-in on 127.0.0.1,%d with %s" % (port, DB_FILE), flush=True)
        server.serve_forever()


if __name__ == "__main__":
    main()
