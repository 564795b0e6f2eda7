#!/usr/bin/env python3
"""Stand-in for Microsoft SQL Server, which can't be had on this machine. It lets DBSelector's own
SqlClient code run, and no more: it speaks the TDS that Mono's SqlClient sends (PRELOGIN without
encryption, LOGIN7, SQL batches) on TCP 1433. As the SQL Server Browser on UDP 1434 it answers the
instance query with that port, for any instance name, and the broadcast for all instances with one
instance: this machine's host name and --instance (CyviNia). Both listen on all of this machine's
addresses, since a broadcast does not reach 127.0.0.1 and Mono resolves the host name to the
network address.

Each database is a SQLite file, DATA/name.mdf; DATA/master.mdf lists them in sysdatabases, with the
files attached by sp_attach_db. Batches run in SQLite as they were sent, except what SQLite does not
know: master..sysdatabases, DROP DATABASE / CREATE DATABASE (also behind IF EXISTS), sp_attach_db
and sysobjects. SQLite's errors go back as TDS errors.

    python3 stubs/sqlserver.py [--data DIR] [--port 1433] [--user sa] [--password TCInstall]
                               [--instance CyviNia]
"""
import argparse
import os
import re
import socket
import socketserver
import sqlite3
import struct
import threading

ARGS = None
MASTER_LOCK = threading.Lock()
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # SQL_Latin1_General_CP1_CI_AS
NAME = r"\[((?:[^\]]|\]\])+)\]"
LITERAL = r"N?'((?:[^']|'')*)'"


class SqlError(Exception):
    def __init__(self, number, message, severity=16):
        super().__init__(message)
        self.number, self.severity = number, severity


# ---- the databases -------------------------------------------------------------------------------

def connect(path):
    # Autocommit, as SQL Server runs each statement outside an explicit transaction.
    return sqlite3.connect(path, isolation_level=None, timeout=10, check_same_thread=False)


def master():
    return connect(os.path.join(ARGS.data, 'master.mdf'))


def database_file(name):
    with MASTER_LOCK, master() as db:
        row = db.execute('SELECT filename FROM sysdatabases WHERE name = ?', (name,)).fetchone()
    return row[0] if row else None


def create_database(name):
    with MASTER_LOCK, master() as db:
        if db.execute('SELECT 1 FROM sysdatabases WHERE name = ?', (name,)).fetchone():
            raise SqlError(1801, "Database '%s' already exists. Choose a different database name." % name)
        path = os.path.join(ARGS.data, os.path.basename(name) + '.mdf')
        connect(path).execute('VACUUM')
        db.execute('INSERT INTO sysdatabases VALUES (?, ?)', (name, path))


def drop_database(name):
    with MASTER_LOCK, master() as db:
        row = db.execute('SELECT filename FROM sysdatabases WHERE name = ?', (name,)).fetchone()
        if not row or name.lower() == 'master':
            raise SqlError(3701, "Cannot drop the database '%s', because it does not exist or you do not have permission." % name, 11)
        db.execute('DELETE FROM sysdatabases WHERE name = ?', (name,))
        os.remove(row[0])


def attach_database(name, path):
    try:
        sqlite3.connect('file:%s?mode=rw' % path, uri=True).execute('SELECT COUNT(*) FROM sqlite_master')
    except sqlite3.Error as e:
        raise SqlError(5120, 'Unable to open the physical file "%s". (%s)' % (path, e))
    with MASTER_LOCK, master() as db:
        if db.execute('SELECT 1 FROM sysdatabases WHERE name = ?', (name,)).fetchone():
            raise SqlError(1801, "Database '%s' already exists. Choose a different database name." % name)
        db.execute('INSERT INTO sysdatabases VALUES (?, ?)', (name, os.path.abspath(path)))


def unquote(text, quote):
    return text.replace(quote * 2, quote)


def database_commands(sql):
    """The database statements of a batch made only of them, as (action, name) steps; else None."""
    steps, rest = [], sql.strip()
    patterns = [
        ('if-exists-drop', r"IF\s+EXISTS\s*\(\s*SELECT\s+\*\s+FROM\s+master\.\.sysdatabases\s+WHERE\s+Name\s*=\s*" + LITERAL + r"\s*\)\s*DROP\s+DATABASE\s+" + NAME),
        ('drop', r"DROP\s+DATABASE\s+" + NAME),
        ('create', r"CREATE\s+DATABASE\s+" + NAME),
        ('attach', r"EXEC\s+sp_attach_db\s+@dbName\s*=\s*" + LITERAL + r"\s*,\s*@filename1\s*=\s*" + LITERAL),
    ]
    while rest:
        for action, pattern in patterns:
            m = re.match(pattern + r"\s*;?\s*", rest, re.I)
            if m:
                steps.append((action, m.groups()))
                rest = rest[m.end():]
                break
        else:
            return None
    return steps


def run_database_commands(steps):
    for action, groups in steps:
        if action == 'if-exists-drop':
            if database_file(unquote(groups[0], "'")):
                drop_database(unquote(groups[1], ']'))
        elif action == 'drop':
            drop_database(unquote(groups[0], ']'))
        elif action == 'create':
            create_database(unquote(groups[0], ']'))
        else:
            attach_database(unquote(groups[0], "'"), unquote(groups[1], "'"))


SYSOBJECTS = "(SELECT name, 'U' AS type FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%')"


def run_batch(session, sql):
    """Runs one batch; returns its result as (columns, rows, rowcount)."""
    steps = database_commands(sql)
    if steps is not None:
        run_database_commands(steps)
        return None, None, None
    if re.search(r"master\.\.sysdatabases", sql, re.I):
        db, sql = master(), re.sub(r"master\.\.sysdatabases", 'sysdatabases', sql, flags=re.I)
    else:
        db, sql = session.db, re.sub(r"\bsysobjects\b", SYSOBJECTS + ' AS sysobjects', sql, flags=re.I)
    try:
        cursor = db.execute(sql)
    except sqlite3.Warning:  # more than one statement
        db.executescript(sql)
        return None, None, None
    except sqlite3.Error as e:
        raise SqlError(50000, str(e))
    if cursor.description:
        return [d[0] for d in cursor.description], cursor.fetchall(), None
    return None, None, cursor.rowcount if cursor.rowcount >= 0 else None


# ---- TDS -----------------------------------------------------------------------------------------

def b_varchar(text):
    data = text.encode('utf-16-le')
    return bytes([len(text)]) + data


def us_varchar(text):
    return struct.pack('<H', len(text)) + text.encode('utf-16-le')


def envchange(kind, new, old=b''):
    body = bytes([kind]) + new + old
    return b'\xe3' + struct.pack('<H', len(body)) + body


def done(status=0, count=None, command=0):
    if count is not None:
        status |= 0x10
    return b'\xfd' + struct.pack('<HHQ', status, command, count or 0)


def error_token(e):
    body = struct.pack('<IBB', e.number, 1, e.severity) + us_varchar(str(e)) + b_varchar('CYVINIA') + b_varchar('') + struct.pack('<I', 1)
    return b'\xaa' + struct.pack('<H', len(body)) + body


def column_type(values):
    kinds = {type(v) for v in values if v is not None}
    if kinds and kinds <= {int}:
        return 'int'
    if kinds and kinds <= {int, float}:
        return 'float'
    if kinds == {bytes}:
        return 'bytes'
    return 'text'


def result_set(columns, rows):
    kinds = [column_type([r[i] for r in rows]) for i in range(len(columns))]
    meta = b'\x81' + struct.pack('<H', len(columns))
    for name, kind in zip(columns, kinds):
        meta += struct.pack('<IH', 0, 0x0001)
        meta += {'int': b'\x26\x08', 'float': b'\x6d\x08', 'bytes': b'\xa5\x40\x1f',
                 'text': b'\xe7\x40\x1f' + COLLATION}[kind]
        meta += b_varchar(name)
    out = [meta]
    for row in rows:
        out.append(b'\xd1')
        for value, kind in zip(row, kinds):
            if kind in ('int', 'float'):
                out.append(b'\x00' if value is None else b'\x08' + struct.pack('<q' if kind == 'int' else '<d', value))
            else:
                data = value if kind == 'bytes' else None if value is None else str(value).encode('utf-16-le')[:8000]
                out.append(b'\xff\xff' if data is None else struct.pack('<H', len(data)) + data)
    return b''.join(out)


class Session(socketserver.BaseRequestHandler):
    db = None
    database = 'master'

    def read_message(self):
        data, status = b'', 0
        while True:
            header = self.read(8)
            if not header:
                return None, None, 0
            kind, packet_status, length = struct.unpack('>BBH', header[:4])
            if not data:
                status = packet_status
            data += self.read(length - 8)
            if packet_status & 0x01:
                return kind, data, status

    def read(self, n):
        data = b''
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                return b''
            data += chunk
        return data

    def send(self, payload):
        size, packet_id = 4096 - 8, 1
        for start in range(0, max(len(payload), 1), size):
            part = payload[start:start + size]
            last = start + size >= len(payload)
            self.request.sendall(struct.pack('>BBHHBB', 4, 1 if last else 0, len(part) + 8, 0, packet_id & 0xff, 0) + part)
            packet_id += 1

    def open(self, database):
        path = database_file(database)
        if path is None:
            raise SqlError(4060, 'Cannot open database "%s" requested by the login. The login failed.' % database, 11)
        self.db = connect(path)
        self.database = database

    def prelogin(self):
        options = [(0, bytes([10, 50, 0x06, 0x40, 0, 0])), (1, b'\x02'), (2, b'\x00'), (4, b'\x00')]
        offset = len(options) * 5 + 1
        head, body = b'', b''
        for token, value in options:
            head += struct.pack('>BHH', token, offset + len(body), len(value))
            body += value
        self.send(head + b'\xff' + body)

    def login(self, data):
        def text(at):
            offset, length = struct.unpack_from('<HH', data, at)
            return data[offset:offset + length * 2]
        user = text(40).decode('utf-16-le')
        password = bytes(((b ^ 0xA5) >> 4) | (((b ^ 0xA5) & 0x0F) << 4) for b in text(44)).decode('utf-16-le')
        self.login_database = text(68).decode('utf-16-le') or 'master'
        if user != ARGS.user or password != ARGS.password:
            raise SqlError(18456, "Login failed for user '%s'." % user, 14)
        self.open(self.login_database)
        tds = data[4:8][::-1]
        ack = b'\x01' + tds + b_varchar('Microsoft SQL Server') + bytes([10, 50, 0x06, 0x40])
        self.send(envchange(1, b_varchar(self.database), b_varchar('master'))
                  + envchange(7, bytes([5]) + COLLATION, b'\x00')
                  + b'\xad' + struct.pack('<H', len(ack)) + ack
                  + envchange(4, b_varchar('4096'), b_varchar('4096'))
                  + done())

    def batch(self, data, status):
        prefix = b''
        if status & 0x18:  # a pooled connection's reset: back to the login's database, opened anew
            self.open(self.login_database)
            prefix = envchange(18, b'\x00', b'\x00')
        headers = struct.unpack_from('<I', data)[0]
        sql = data[headers:].decode('utf-16-le')
        columns, rows, count = run_batch(self, sql)
        if columns is None:
            self.send(prefix + done(count=count))
        else:
            self.send(prefix + result_set(columns, rows) + done(count=len(rows), command=0xC1))

    def handle(self):
        while True:
            kind, data, status = self.read_message()
            if kind is None:
                return
            try:
                if kind == 0x12:
                    self.prelogin()
                elif kind == 0x10:
                    self.login(data)
                elif kind == 0x01:
                    self.batch(data, status)
                elif kind == 0x06:
                    self.send(done(0x20))
                else:
                    raise SqlError(50000, 'Not supported by this stand-in: TDS message type %d' % kind)
            except SqlError as e:
                self.send(error_token(e) + done(0x02))


class Browser(socketserver.BaseRequestHandler):
    """The SQL Server Browser: CLNT_UCAST_INST (4, instance name) is answered with the TCP port of that
    instance, CLNT_BCAST_EX (2) with the one instance that this stand-in is."""

    def handle(self):
        data, sock = self.request
        if data[:1] == b'\x04':
            instance = data[1:].split(b'\x00')[0].decode('ascii', 'replace')
        elif data[:1] == b'\x02':
            instance = ARGS.instance
        else:
            return
        text = 'ServerName;%s;InstanceName;%s;IsClustered;No;Version;10.50.1600.1;tcp;%d;;' % (
            socket.gethostname(), instance, ARGS.port)
        sock.sendto(b'\x05' + struct.pack('<H', len(text)) + text.encode('ascii'), self.client_address)


class TcpServer(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == '__main__':
    parser = argparse.ArgumentParser(description=__doc__, formatter_class=argparse.RawDescriptionHelpFormatter)
    parser.add_argument('--data', default='/var/lib/melvalor/sqlserver')
    parser.add_argument('--port', type=int, default=1433)
    parser.add_argument('--browser-port', type=int, default=1434)
    parser.add_argument('--user', default='sa')
    parser.add_argument('--password', default='TCInstall')
    parser.add_argument('--instance', default='CyviNia')
    ARGS = parser.parse_args()
    os.makedirs(ARGS.data, exist_ok=True)
    master().executescript('CREATE TABLE IF NOT EXISTS sysdatabases (name TEXT COLLATE NOCASE PRIMARY KEY, filename TEXT);'
                           "INSERT OR IGNORE INTO sysdatabases VALUES ('master', '%s')" % os.path.join(ARGS.data, 'master.mdf'))
    browser = socketserver.ThreadingUDPServer(('', ARGS.browser_port), Browser)
    threading.Thread(target=browser.serve_forever, daemon=True).start()
    TcpServer(('', ARGS.port), Session).serve_forever()
