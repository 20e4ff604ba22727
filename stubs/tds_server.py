#!/usr/bin/env python3
"""Stand-in for SQL Server: a small TDS server on 127.0.0.1 that does the SQL work with SQLite.

It answers what Mono's System.Data.SqlClient sends for the pages of FondoAhorro: log-in, SQL
batches, sp_executesql with int, varchar and money parameters, result sets, row counts and errors.
Usage: tds_server.py DATABASE_FILE SCHEMA_FILE [PORT]; a new database file gets the schema.
"""
import decimal
import os
import re
import socketserver
import sqlite3
import struct
import sys
import threading

COLLATION = bytes.fromhex("0904d00034")  # Latin1_General, code page 1252
DB_LOCK = threading.Lock()
DB = None

sqlite3.register_adapter(decimal.Decimal, str)
sqlite3.register_converter("money", lambda text: decimal.Decimal(text.decode()))


def open_database(path, schema):
    global DB
    new = not os.path.exists(path)
    DB = sqlite3.connect(":memory:", check_same_thread=False, isolation_level=None,
                         detect_types=sqlite3.PARSE_DECLTYPES)
    DB.execute("ATTACH DATABASE ? AS dbo", (path,))
    if new:
        with open(schema, encoding="utf-8") as f:
            DB.executescript(f.read())


def translate(sql):
    """The T-SQL forms of the pages that SQLite lacks: string + and DELETE without FROM."""
    sql = re.sub(r"'%' \+ (@\w+) \+ '%'", r"'%' || \1 || '%'", sql)
    return re.sub(r"^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", sql, flags=re.I)


def execute(sql, params):
    with DB_LOCK:
        cursor = DB.execute(translate(sql), params)
        if cursor.description is None:
            return None, None, cursor.rowcount
        return [d[0] for d in cursor.description], cursor.fetchall(), None


def us_varchar(text):
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


def b_varchar(text):
    return bytes([len(text)]) + text.encode("utf-16-le")


def done(token, status, count=0, command=0xC1):
    """DONE, DONEPROC or DONEINPROC; the client counts rows only where command is not SELECT (0xC1)."""
    return struct.pack("<BHHQ", token, status, command, count)


def column_type(values):
    value = next((v for v in values if v is not None), None)
    if isinstance(value, decimal.Decimal):
        return b"\x6e\x08"
    if isinstance(value, str):
        return b"\xe7" + struct.pack("<H", 8000) + COLLATION
    return b"\x26\x04"


def column_value(kind, value):
    if value is None:
        return b"\xff\xff" if kind[0] == 0xE7 else b"\x00"
    if kind[0] == 0x6E:
        units = int((decimal.Decimal(value) * 10000).to_integral_value(decimal.ROUND_HALF_UP))
        return b"\x08" + struct.pack("<iI", units >> 32, units & 0xFFFFFFFF)
    if kind[0] == 0xE7:
        data = str(value).encode("utf-16-le")
        return struct.pack("<H", len(data)) + data
    return bytes([kind[1]]) + int(value).to_bytes(kind[1], "little", signed=True)


def result_tokens(names, rows):
    kinds = [column_type([row[i] for row in rows]) for i in range(len(names))]
    out = bytearray(b"\x81" + struct.pack("<H", len(names)))
    for name, kind in zip(names, kinds):
        out += struct.pack("<IH", 0, 1) + kind + b_varchar(name)
    for row in rows:
        out += b"\xd1" + b"".join(column_value(k, v) for k, v in zip(kinds, row))
    return bytes(out)


def run(sql, params, in_proc):
    """Tokens for one statement: rows or a count, or an error, then the DONE that ends it."""
    token = 0xFF if in_proc else 0xFD
    more = 0x01 if in_proc else 0
    try:
        names, rows, count = execute(sql, params)
    except sqlite3.Error as error:
        message = str(error)
        body = struct.pack("<IBB", 50000, 1, 16) + us_varchar(message) + b_varchar("AHORRO") + b_varchar("") + struct.pack("<I", 1)
        return b"\xaa" + struct.pack("<H", len(body)) + body + done(token, more | 0x02)
    if names is None:
        return done(token, more | 0x10, max(count, 0), 0)
    return result_tokens(names, rows) + done(token, more | 0x10, len(rows))


def read_type_value(data, pos):
    """One RPC parameter's TYPE_INFO and value, as a Python value, and the next position."""
    kind = data[pos]
    pos += 1
    if kind in (0x26, 0x6E):
        pos += 1
        size = data[pos]
        raw = data[pos + 1:pos + 1 + size]
        pos += 1 + size
        if size == 0:
            return None, pos
        if kind == 0x6E:
            high, low = struct.unpack("<iI", raw)
            return decimal.Decimal(high << 32 | low) / 10000, pos
        return int.from_bytes(raw, "little", signed=True), pos
    if kind in (0xA7, 0xE7):
        pos += 2 + 5
        size = struct.unpack_from("<H", data, pos)[0]
        pos += 2
        if size == 0xFFFF:
            return None, pos
        raw = data[pos:pos + size]
        return raw.decode("utf-16-le" if kind == 0xE7 else "cp1252"), pos + size
    raise ValueError("parameter type 0x%02X is not supported" % kind)


def rpc(data):
    pos = struct.unpack_from("<I", data)[0]  # past ALL_HEADERS
    name_length = struct.unpack_from("<H", data, pos)[0]
    pos += 4 if name_length == 0xFFFF else 2 + 2 * name_length
    pos += 2  # option flags
    values = []
    while pos < len(data):
        name_length = data[pos]
        name = data[pos + 1:pos + 1 + 2 * name_length].decode("utf-16-le")
        pos += 1 + 2 * name_length + 1
        value, pos = read_type_value(data, pos)
        values.append((name.lstrip("@"), value))
    sql = values[0][1]
    params = dict(values[2:])
    return run(sql, params, True) + b"\x79" + struct.pack("<i", 0) + done(0xFE, 0)


def prelogin():
    options = [(0, bytes([15, 0, 0x07, 0xD0, 0, 0])), (1, b"\x02"), (2, b"\x00"), (3, b""), (4, b"\x00")]
    offset = 5 * len(options) + 1
    head, body = bytearray(), bytearray()
    for kind, value in options:
        head += struct.pack(">BHH", kind, offset + len(body), len(value))
        body += value
    return bytes(head) + b"\xff" + bytes(body)


def login():
    collation = bytes([7, 5]) + COLLATION + b"\x00"
    ack = b"\x01" + bytes([0x74, 0, 0, 0x04]) + b_varchar("AHORRO stand-in") + bytes([15, 0, 0, 0])
    return (b"\xe3" + struct.pack("<H", len(collation)) + collation
            + b"\xad" + struct.pack("<H", len(ack)) + ack + done(0xFD, 0))


class Handler(socketserver.BaseRequestHandler):
    def read(self, size):
        data = b""
        while len(data) < size:
            chunk = self.request.recv(size - len(data))
            if not chunk:
                raise ConnectionError
            data += chunk
        return data

    def message(self):
        kind, data = None, b""
        while True:
            kind, status, length = struct.unpack(">BBH", self.read(4))
            self.read(4)
            data += self.read(length - 8)
            if status & 0x01:
                return kind, data

    def send(self, payload):
        size = 4096 - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b""]
        for number, chunk in enumerate(chunks, 1):
            status = 0x01 if number == len(chunks) else 0
            self.request.sendall(struct.pack(">BBHHBB", 0x04, status, len(chunk) + 8, 0, number % 256, 0) + chunk)

    def handle(self):
        try:
            while True:
                kind, data = self.message()
                if kind == 0x12:
                    self.send(prelogin())
                elif kind == 0x10:
                    self.send(login())
                elif kind == 0x01:
                    self.send(run(data[struct.unpack_from("<I", data)[0]:].decode("utf-16-le"), {}, False))
                elif kind == 0x03:
                    self.send(rpc(data))
        except ConnectionError:
            pass


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == "__main__":
    open_database(sys.argv[1], sys.argv[2])
    port = int(sys.argv[3]) if len(sys.argv) > 3 else 1433
    with Server(("127.0.0.1", port), Handler) as server:
        print("SQL Server stand-in on 127.0.0.1:%d, database %s" % (port, sys.argv[1]), flush=True)
        server.serve_forever()
