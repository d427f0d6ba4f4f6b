#!/usr/bin/env python3
"""Stand-in for SQL Server, which can't be had here: speaks enough TDS for Mono's SqlClient
(PRELOGIN without encryption, LOGIN7, SQL batches) and runs each batch on an in-memory SQLite
database loaded from the SQL script named on the command line.

    python3 sqlserver.py [SCRIPT.sql] [PORT]     (listens on 127.0.0.1, port 1433 by default)
"""
import socket, sqlite3, struct, sys, threading

NVARCHAR, INTN, FLTN = 0xE7, 0x26, 0x6D


def b_varchar(text):
    return bytes([len(text)]) + text.encode("utf-16-le")


def read_message(sock):
    """The type and payload of one client message, which may span packets; None at the end."""
    payload = b""
    while True:
        header = sock.recv(8, socket.MSG_WAITALL)
        if len(header) < 8:
            return None
        kind, status, length = header[0], header[1], struct.unpack(">H", header[2:4])[0]
        payload += sock.recv(length - 8, socket.MSG_WAITALL) if length > 8 else b""
        if status & 0x01:
            return kind, payload


def send_message(sock, payload, size=4096):
    chunks = [payload[i:i + size - 8] for i in range(0, len(payload), size - 8)] or [b""]
    for n, chunk in enumerate(chunks):
        last = 0x01 if n == len(chunks) - 1 else 0x00
        sock.sendall(struct.pack(">BBHHBB", 0x04, last, len(chunk) + 8, 0, (n + 1) % 256, 0) + chunk)


def done(status, count, command=0xC1):  # command 0xC1: a SELECT
    return struct.pack("<BHHQ", 0xFD, status, command, count)


def prelogin_reply():
    options = [(0x00, b"\x10\x00\x00\x00\x00\x00"), (0x01, b"\x02"), (0x02, b"\x00"), (0x04, b"\x00")]
    table, data, offset = b"", b"", 5 * len(options) + 1
    for option, value in options:
        table += struct.pack(">BHH", option, offset + len(data), len(value))
        data += value
    return table + b"\xFF" + data


def login_reply(login):
    offset, count = struct.unpack_from("<HH", login, 68)  # ibDatabase, cchDatabase
    database = login[offset:offset + 2 * count].decode("utf-16-le") or "master"
    env = bytes([1]) + b_varchar(database) + b_varchar("master")
    ack = b"\x01" + struct.pack(">I", 0x74000004) + b_varchar("sqlserver.py") + b"\x01\x00\x00\x00"
    return (b"\xE3" + struct.pack("<H", len(env)) + env + b"\xAD" + struct.pack("<H", len(ack)) + ack
            + done(0, 0))


def column_type(values):
    value = next((v for v in values if v is not None), "")
    return INTN if isinstance(value, int) else FLTN if isinstance(value, float) else NVARCHAR


def encode(kind, value):
    if value is None:
        return b"\xFF\xFF" if kind == NVARCHAR else b"\x00"
    if kind == NVARCHAR:
        text = str(value).encode("utf-16-le")
        return struct.pack("<H", len(text)) + text
    return b"\x08" + struct.pack("<q" if kind == INTN else "<d", value)


def result_set(names, rows):
    kinds = [column_type(column) for column in zip(*rows)] or [NVARCHAR] * len(names)
    reply = b"\x81" + struct.pack("<H", len(names))
    for name, kind in zip(names, kinds):
        info = struct.pack("<BH", kind, 8000) + b"\x09\x04\xD0\x00\x34" if kind == NVARCHAR else bytes([kind, 8])
        reply += struct.pack("<IH", 0, 0x0009) + info + b_varchar(name)
    for row in rows:
        reply += b"\xD1" + b"".join(encode(kind, value) for kind, value in zip(kinds, row))
    return reply + done(0x10, len(rows))


def error(message):
    text = message.encode("utf-16-le")
    body = (struct.pack("<iBBH", 50000, 1, 16, len(message)) + text + b_varchar("sqlserver.py")
            + b_varchar("") + struct.pack("<i", 1))
    return b"\xAA" + struct.pack("<H", len(body)) + body + done(0x02, 0)


def run_batch(database, lock, payload):
    sql = payload[struct.unpack_from("<I", payload)[0]:].decode("utf-16-le")
    try:
        with lock:
            cursor = database.execute(sql)
            rows = cursor.fetchall()
        if cursor.description is None:
            return done(0x10 if cursor.rowcount >= 0 else 0, max(cursor.rowcount, 0), 0)
        return result_set([column[0] for column in cursor.description], rows)
    except sqlite3.Error as e:
        return error(str(e))


def serve(sock, database, lock):
    with sock:
        while (message := read_message(sock)) is not None:
            kind, payload = message
            if kind == 0x12:
                send_message(sock, prelogin_reply())
            elif kind == 0x10:
                send_message(sock, login_reply(payload))
            elif kind == 0x01:
                send_message(sock, run_batch(database, lock, payload))


def main(args):
    database = sqlite3.connect(":memory:", check_same_thread=False, isolation_level=None)
    if args and args[0].endswith(".sql"):
        with open(args.pop(0), encoding="utf-8") as script:
            database.executescript(script.read())
    listener = socket.create_server(("127.0.0.1", int(args[0]) if args else 1433))
    lock = threading.Lock()
    while True:
        connection, _ = listener.accept()
        threading.Thread(target=serve, args=(connection, database, lock), daemon=True).start()


if __name__ == "__main__":
    main(sys.argv[1:])
