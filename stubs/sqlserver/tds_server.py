#!/usr/bin/env python3
"""Stand-in for Microsoft SQL Server: a small TDS 7.2-7.4 server that runs the SQL on SQLite files.

One SQLite file per database name: <data>/<DBNAME>.db. No encryption, SQL logins only.
Understands SQL batches and sp_executesql RPCs with typed parameters; answers with
COLMETADATA/ROW/DONE tokens, and with ERROR tokens for failed logins and SQL errors.
"""
import argparse, datetime, decimal, os, re, socketserver, sqlite3, struct, threading
from decimal import Decimal

COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # SQL_Latin1_General_CP1_CI_AS
DAY0, DATE0 = datetime.datetime(1900, 1, 1), datetime.date(1, 1, 1)
SPIDS, SPID_LOCK = [50], threading.Lock()


def _to_datetime(b):
    try:
        return datetime.datetime.fromisoformat(b.decode())
    except ValueError:
        return b.decode()


for _name in ('DATETIME', 'DATETIME2', 'SMALLDATETIME', 'DATE'):
    sqlite3.register_converter(_name, _to_datetime)
for _name in ('DECIMAL', 'NUMERIC', 'MONEY'):
    sqlite3.register_converter(_name, lambda b: Decimal(b.decode()))
sqlite3.register_converter('BIT', lambda b: b not in (b'0', b'0.0'))


# ---- reading -------------------------------------------------------------------------------

def b_varchar(buf, pos):
    n = buf[pos]
    return buf[pos + 1:pos + 1 + 2 * n].decode('utf-16-le'), pos + 1 + 2 * n


def read_plp(buf, pos):
    (total,) = struct.unpack_from('<Q', buf, pos)
    pos += 8
    if total == 0xFFFFFFFFFFFFFFFF:
        return None, pos
    data = b''
    while True:
        (n,) = struct.unpack_from('<I', buf, pos)
        pos += 4
        if n == 0:
            return data, pos
        data += buf[pos:pos + n]
        pos += n


def read_time(raw, scale):
    ticks = int.from_bytes(raw, 'little') * 10 ** (7 - scale)  # 100 ns units
    return datetime.timedelta(microseconds=ticks // 10)


def read_param(buf, pos):
    """One RPC parameter -> (name, python value for sqlite, new position)."""
    name, pos = b_varchar(buf, pos)
    t = buf[pos + 1]
    pos += 2  # status flags, type
    fixed = {0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x7F: 8, 0x3E: 8, 0x3B: 4, 0x3D: 8, 0x3C: 8, 0x7A: 4, 0x1F: 0}
    if t in fixed:
        n, info = fixed[t], {0x30: 0x26, 0x32: 0x68, 0x34: 0x26, 0x38: 0x26, 0x7F: 0x26,
                             0x3E: 0x6D, 0x3B: 0x6D, 0x3D: 0x6F, 0x3C: 0x6E, 0x7A: 0x6E, 0x1F: 0x1F}[t]
        raw, pos = buf[pos:pos + n], pos + n
        return name, (convert(info, raw, n, 0) if n else None), pos
    if t in (0x26, 0x68, 0x6D, 0x6E, 0x6F, 0x6A, 0x6C, 0x37, 0x3F, 0x28, 0x29, 0x2A):
        scale = 0
        if t in (0x6A, 0x6C, 0x37, 0x3F):
            scale, pos = buf[pos + 2], pos + 3
        elif t in (0x29, 0x2A):
            scale, pos = buf[pos], pos + 1
        elif t != 0x28:
            pos += 1
        n = buf[pos]
        raw, pos = buf[pos + 1:pos + 1 + n], pos + 1 + n
        return name, (convert(t, raw, n, scale) if n else None), pos
    if t in (0xE7, 0xEF, 0xA7, 0xAF, 0xA5, 0xAD):
        (maxlen,) = struct.unpack_from('<H', buf, pos)
        pos += 2 + (5 if t in (0xE7, 0xEF, 0xA7, 0xAF) else 0)
        if maxlen == 0xFFFF:
            raw, pos = read_plp(buf, pos)
        else:
            (n,) = struct.unpack_from('<H', buf, pos)
            raw, pos = (None, pos + 2) if n == 0xFFFF else (buf[pos + 2:pos + 2 + n], pos + 2 + n)
    elif t in (0x63, 0x23, 0x22):  # NTEXT, TEXT, IMAGE
        pos += 4 + (5 if t != 0x22 else 0)
        (n,) = struct.unpack_from('<i', buf, pos)
        raw, pos = (None, pos + 4) if n < 0 else (buf[pos + 4:pos + 4 + n], pos + 4 + n)
    else:
        raise ValueError('Parameter %s: TDS type 0x%02X is not supported here' % (name, t))
    if raw is None or t in (0xA5, 0xAD, 0x22):
        return name, raw, pos
    return name, raw.decode('utf-16-le' if t in (0xE7, 0xEF, 0x63) else 'cp1252'), pos


def iso(d):
    return d.strftime('%Y-%m-%d %H:%M:%S.%f')[:-3] if d.microsecond else d.strftime('%Y-%m-%d %H:%M:%S')


def convert(t, raw, n, scale):
    if t == 0x26:
        return int.from_bytes(raw, 'little', signed=True)
    if t == 0x68:
        return int(raw[0] != 0)
    if t == 0x6D:
        return struct.unpack('<d' if n == 8 else '<f', raw)[0]
    if t == 0x6E:
        v = struct.unpack('<i', raw)[0] if n == 4 else (struct.unpack('<i', raw[:4])[0] << 32) | struct.unpack('<I', raw[4:])[0]
        return v / 10000
    if t == 0x6F:
        if n == 4:
            days, mins = struct.unpack('<HH', raw)
            return iso(DAY0 + datetime.timedelta(days=days, minutes=mins))
        days, ticks = struct.unpack('<iI', raw)
        return iso(DAY0 + datetime.timedelta(days=days, milliseconds=round(ticks * 10 / 3)))
    if t in (0x6A, 0x6C, 0x37, 0x3F):
        v = int.from_bytes(raw[1:], 'little') * (1 if raw[0] else -1)
        return v if scale == 0 else v / 10 ** scale
    if t == 0x28:
        return iso(datetime.datetime.combine(DATE0 + datetime.timedelta(days=int.from_bytes(raw, 'little')),
                                             datetime.time()))
    tlen = n - 3 if t == 0x2A else n
    delta = read_time(raw[:tlen], scale)
    if t == 0x29:
        return str(datetime.datetime.min + delta)[11:]
    day = DATE0 + datetime.timedelta(days=int.from_bytes(raw[tlen:], 'little'))
    return iso(datetime.datetime.combine(day, datetime.time()) + delta)


# ---- writing -------------------------------------------------------------------------------

def us(s):
    return s.encode('utf-16-le')


def bv(s):
    return bytes([len(s)]) + us(s)


def token(tok, body):
    return bytes([tok]) + struct.pack('<H', len(body)) + body


def envchange(kind, new, old=''):
    if kind == 7:
        return token(0xE3, bytes([kind, len(new)]) + new + b'\x00')
    return token(0xE3, bytes([kind]) + bv(new) + bv(old))


def error(number, msg, state=1, cls=16):
    body = struct.pack('<iBB', number, state, cls) + struct.pack('<H', len(msg)) + us(msg)
    return token(0xAA, body + bv('IMPRINT-SQL') + bv('') + struct.pack('<i', 1))


def done(status=0, cmd=0, count=0, tok=0xFD):
    return struct.pack('<BHHQ', tok, status, cmd, count)


def decl_kind(decl):
    d = (decl or '').upper()
    for key, kind in (('BIGINT', 'int8'), ('INT', 'int'), ('CHAR', 'str'), ('TEXT', 'str'), ('DATE', 'dt'),
                      ('TIME', 'dt'), ('DEC', 'dec'), ('NUM', 'dec'), ('MONEY', 'dec'), ('BIT', 'bit'),
                      ('REAL', 'float'), ('FLOA', 'float'), ('DOUB', 'float'), ('BIN', 'bytes'), ('BLOB', 'bytes')):
        if key in d:
            return kind
    return 'str'


def column_kind(values, decl):
    kinds = {type(v) for v in values if v is not None}
    if not kinds:
        return decl_kind(decl)
    if kinds == {bool}:
        return 'bit'
    if kinds == {datetime.datetime}:
        return 'dt'
    if kinds == {bytes}:
        return 'bytes'
    if kinds & {str, bytes, datetime.datetime}:
        return 'str'
    if Decimal in kinds:
        return 'dec'
    if float in kinds:
        return 'float'
    return 'int' if all(-2 ** 31 <= v < 2 ** 31 for v in values if v is not None) else 'int8'


def typeinfo(kind, values):
    """TYPE_INFO bytes and an encoder for one result column."""
    if kind in ('int', 'int8'):
        n = 4 if kind == 'int' else 8
        return bytes([0x26, n]), lambda v: bytes([n]) + int(v).to_bytes(n, 'little', signed=True)
    if kind == 'float':
        return b'\x6D\x08', lambda v: b'\x08' + struct.pack('<d', float(v))
    if kind == 'bit':
        return b'\x68\x01', lambda v: b'\x01' + bytes([int(bool(v))])
    if kind == 'dt':
        def enc(v):
            days = (v.date() - DAY0.date()).days
            ticks = round((v.hour * 3600 + v.minute * 60 + v.second + v.microsecond / 1e6) * 300)
            if ticks >= 300 * 86400:
                days, ticks = days + 1, ticks - 300 * 86400
            return b'\x08' + struct.pack('<iI', days, ticks)
        return b'\x6F\x08', enc
    if kind == 'dec':
        scale = min(18, max([max(0, -Decimal(v).as_tuple().exponent) for v in values if v is not None] or [0]))

        def enc(v):
            n = int((abs(Decimal(v)) * Decimal(10) ** scale).to_integral_value())
            return b'\x11' + bytes([int(Decimal(v) >= 0)]) + n.to_bytes(16, 'little')
        return bytes([0x6A, 17, 38, scale]), enc
    if kind == 'bytes':
        big = any(v is not None and len(v) > 8000 for v in values)
        return (b'\xA5\xFF\xFF', plp) if big else (b'\xA5\x40\x1F', lambda v: struct.pack('<H', len(v)) + v)
    texts = [v if isinstance(v, str) else str(v) for v in values if v is not None]
    if any(len(us(v)) > 8000 for v in texts):
        return b'\xE7\xFF\xFF' + COLLATION, lambda v: plp(us(str(v)))
    return b'\xE7\x40\x1F' + COLLATION, lambda v: struct.pack('<H', len(us(str(v)))) + us(str(v))


def plp(data):
    return struct.pack('<QI', len(data), len(data)) + data + b'\x00\x00\x00\x00' if data else b'\0' * 12


def null_of(info):
    if info[0] in (0xE7, 0xA5):
        return b'\xFF' * (8 if info[1:3] == b'\xFF\xFF' else 2)
    return b'\x00'


def source_decl(decls, name, sql):
    """Declared type of a result column: by its name, else by the column it aliases ([table.]column AS name)."""
    if name.upper() in decls:
        return decls[name.upper()]
    m = re.search(r'(?:\w+\.)?\[?(\w+)\]?\s+AS\s+[\["]?%s[\]"]?(?!\w)' % re.escape(name), sql, re.I)
    return decls.get(m.group(1).upper()) if m else None


def result_set(cursor, rows, decls, sql):
    names = [d[0] for d in cursor.description]
    cols = []
    meta = struct.pack('<H', len(names))
    for i, name in enumerate(names):
        values = [r[i] for r in rows]
        kind = column_kind(values, source_decl(decls(), name, sql) if all(v is None for v in values) else None)
        info, enc = typeinfo(kind, values)
        cols.append((info, enc))
        meta += struct.pack('<IH', 0, 0x0009) + info + bv(name)
    out = [b'\x81' + meta]
    for r in rows:
        parts = [b'\xD1']
        for (info, enc), v in zip(cols, r):
            parts.append(null_of(info) if v is None else enc(v))
        out.append(b''.join(parts))
    return b''.join(out)


# ---- SQL -----------------------------------------------------------------------------------

class Params(dict):
    """Named parameters; T-SQL names are case-insensitive."""
    def __missing__(self, key):
        return dict.__getitem__(self, key.lower())


def translate(sql):
    sql = re.sub(r"(?<![\w'])N'", "'", sql)
    sql = re.sub(r'\bISNULL\s*\(', 'IFNULL(', sql, flags=re.I)
    sql = re.sub(r'\bLEN\s*\(', 'LENGTH(', sql, flags=re.I)
    sql = re.sub(r'\bGETDATE\s*\(\s*\)', "strftime('%Y-%m-%d %H:%M:%S','now','localtime')", sql, flags=re.I)
    sql = re.sub(r'\bWITH\s*\(\s*NOLOCK\s*\)', '', sql, flags=re.I)
    return re.sub(r'(\bdbo|\[dbo\])\.', '', sql, flags=re.I)


def statements(sql):
    acc = ''
    for piece in sql.split(';'):
        acc += piece + ';'
        if sqlite3.complete_statement(acc):
            if acc.strip(' \t\r\n;'):
                yield acc
            acc = ''
    if acc.strip(' \t\r\n;'):
        yield acc


def top_to_limit(stmt):
    m = re.match(r'(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?', stmt, re.I)
    if not m:
        return stmt
    return m.group(1) + stmt[m.end():].rstrip().rstrip(';') + ' LIMIT %s;' % m.group(2)


# ---- session -------------------------------------------------------------------------------

class Session(socketserver.BaseRequestHandler):
    def setup(self):
        self.packet_size, self.db, self.conn, self._decls = 4096, None, None, None
        with SPID_LOCK:
            SPIDS[0] += 1
            self.spid = SPIDS[0]
        decimal.getcontext().prec = 60

    def recv_exact(self, n):
        data = b''
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                raise EOFError
            data += chunk
        return data

    def read_message(self):
        payload, kind = b'', None
        while True:
            head = self.recv_exact(8)
            kind, status, length = head[0], head[1], struct.unpack('>H', head[2:4])[0]
            payload += self.recv_exact(length - 8)
            if status & 1:
                return kind, payload

    def send(self, data, kind=4):
        size = self.packet_size - 8
        chunks = [data[i:i + size] for i in range(0, len(data), size)] or [b'']
        out = b''
        for i, c in enumerate(chunks):
            last = i == len(chunks) - 1
            out += struct.pack('>BBHHBB', kind, 1 if last else 0, len(c) + 8, self.spid, (i + 1) % 256, 0) + c
        self.request.sendall(out)

    def handle(self):
        try:
            kind, data = self.read_message()
            if kind == 0x12:
                self.prelogin()
                kind, data = self.read_message()
            if kind != 0x10 or not self.login(data):
                return
            while True:
                kind, data = self.read_message()
                if kind == 1:
                    self.send(self.run(data[struct.unpack_from('<I', data)[0]:].decode('utf-16-le'), Params(), False))
                elif kind == 3:
                    self.send(self.rpc(data))
                elif kind == 6:
                    self.send(done(0x20))
                else:
                    self.send(error(50000, 'Request type %d is not supported here.' % kind) + done(2))
        except (EOFError, ConnectionError):
            pass
        finally:
            if self.conn:
                self.conn.close()

    def prelogin(self):
        opts = [(0, bytes([14, 0, 0x03, 0xE8, 0, 0])), (1, b'\x02'), (2, b'\x00'), (3, b''), (4, b'\x00')]
        pos, head, body = 5 * len(opts) + 1, b'', b''
        for tok, val in opts:
            head += struct.pack('>BHH', tok, pos + len(body), len(val))
            body += val
        self.send(head + b'\xFF' + body)

    def login(self, d):
        version, packet_size = struct.unpack_from('<II', d, 4)

        def field(off, password=False):
            start, n = struct.unpack_from('<HH', d, off)
            raw = d[start:start + 2 * n]
            if password:
                raw = bytes((((b ^ 0xA5) << 4) & 0xF0) | ((b ^ 0xA5) >> 4) for b in raw)
            return raw.decode('utf-16-le')
        user, password, database = field(40), field(44, True), field(68)
        if user.upper() != self.server.user.upper() or password != self.server.password:
            self.send(error(18456, "Login failed for user '%s'." % user, 1, 14) + done(2))
            return False
        path = ':memory:'
        if database:
            files = {f.lower(): f for f in os.listdir(self.server.data) if f.lower().endswith('.db')}
            name = files.get(database.lower() + '.db')
            if not name or re.search(r'[\\/]', database):
                self.send(error(4060, 'Cannot open database "%s" requested by the login. The login failed.'
                                % database, 1, 11) + done(2))
                return False
            path = os.path.join(self.server.data, name)
        self.conn = sqlite3.connect(path, isolation_level=None, detect_types=sqlite3.PARSE_DECLTYPES)
        self.conn.create_function('CONCAT', -1, lambda *a: ''.join('' if x is None else str(x) for x in a))
        self.packet_size = packet_size if 512 <= packet_size <= 32767 else 4096
        ack = struct.pack('>BI', 1, version if version >> 24 in (0x72, 0x73, 0x74) else 0x74000004)
        self.send(envchange(1, database or 'master', 'master') + envchange(7, COLLATION)
                  + envchange(2, 'us_english') + token(0xAD, ack + bv('Microsoft SQL Server') + bytes([14, 0, 3, 0xE8]))
                  + envchange(4, str(self.packet_size), '4096') + done())
        return True

    def decls(self):
        if self._decls is None:
            self._decls = {}
            for (table,) in self.conn.execute("SELECT name FROM sqlite_master WHERE type IN ('table','view')"):
                for row in self.conn.execute('PRAGMA table_info("%s")' % table.replace('"', '""')):
                    self._decls.setdefault(row[1].upper(), row[2])
        return self._decls

    def rpc(self, d):
        pos = struct.unpack_from('<I', d)[0]
        (n,) = struct.unpack_from('<H', d, pos)
        if n == 0xFFFF:
            proc, pos = struct.unpack_from('<H', d, pos + 2)[0], pos + 4
        else:
            proc, pos = d[pos + 2:pos + 2 + 2 * n].decode('utf-16-le'), pos + 2 + 2 * n
        pos += 2  # option flags
        if proc != 10 and str(proc).lower() not in ('sp_executesql', 'dbo.sp_executesql'):
            return error(2812, "Could not find stored procedure '%s'." % proc) + done(2, tok=0xFE)
        values = []
        try:
            while pos < len(d) and d[pos] not in (0x80, 0xFF):
                name, value, pos = read_param(d, pos)
                values.append((name, value))
        except (ValueError, struct.error, IndexError) as e:
            return error(8016, str(e)) + done(2, tok=0xFE)
        names = [name.lower() for name, _ in values[2:]]
        for i, name in enumerate(names):
            if name in names[:i]:  # as SQL Server: each parameter is declared once
                return error(134, "The variable name '%s' has already been declared. Variable names must be unique "
                                  "within a query batch or stored procedure." % name) + done(2, tok=0xFE)
        params = Params((name.lstrip('@').lower(), v) for name, v in values[2:])
        return self.run(values[0][1] if values else '', params, True)

    def run(self, sql, params, in_proc):
        parts, failed = [], False
        try:
            for stmt in statements(translate(sql)):
                if re.match(r'\s*(SET|USE)\b', stmt, re.I):
                    parts.append((b'', 0, 0, 0))
                    continue
                cur = self.conn.execute(top_to_limit(stmt), params)
                if cur.description:
                    rows = cur.fetchall()
                    parts.append((result_set(cur, rows, self.decls, stmt), 0x10, 0xC1, len(rows)))
                else:
                    cmd = {'INSERT': 0xC3, 'DELETE': 0xC4, 'UPDATE': 0xC5}.get((stmt.split() or [''])[0].upper(), 0)
                    parts.append((b'', 0x10 if cmd else 0, cmd, max(cur.rowcount, 0)))
                    if not cmd:
                        self._decls = None
        except (sqlite3.Error, ValueError, OverflowError, struct.error) as e:
            parts.append((error(50000, str(e)), 2, 0, 0))
            failed = True
        out = b''
        for i, (tokens, status, cmd, count) in enumerate(parts):
            last = i == len(parts) - 1 and not in_proc
            out += tokens + done(status | (0 if last else 1), cmd, count, 0xFF if in_proc else 0xFD)
        if in_proc:
            return out + b'\x79\x00\x00\x00\x00' + done(2 if failed else 0, tok=0xFE)
        return out or done()


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    p = argparse.ArgumentParser(description='SQL Server stand-in (TDS over SQLite)')
    p.add_argument('--host', default='127.0.0.1')
    p.add_argument('--port', type=int, default=1433)
    p.add_argument('--data', default='data', help='folder with one <DBNAME>.db SQLite file per database')
    p.add_argument('--user', default='SYSADM')
    p.add_argument('--password', default='sysadm')
    a = p.parse_args()
    server = Server((a.host, a.port), Session)
    server.data, server.user, server.password = os.path.abspath(a.data), a.user, a.password
    print('TDS stand-in on %s:%d, data in %s' % (a.host, a.port, server.data), flush=True)
    server.serve_forever()


if __name__ == '__main__':
    main()
