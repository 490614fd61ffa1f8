#!/usr/bin/env python3
# Stands in for the SQL dialect of the SQL Server the program was written for: a pass-through
# proxy for the MySQL protocol on 127.0.0.1:3398 in front of MariaDB on 127.0.0.1:3399. It
# rewrites, in COM_QUERY and COM_STMT_PREPARE packets only, the T-SQL forms MariaDB lacks that
# the program sends; everything else passes untouched.
#   SELECT [DISTINCT] TOP n ...             -> SELECT [DISTINCT] ... LIMIT n
#   CONVERT(datetime, x, 100|109)           -> the same date and time (a time alone on 1900-01-01)
#   CONVERT(VARCHAR(n), c, 120)             -> DATE_FORMAT(c, '%Y-%m-%d %H:%i:%s')
#   sp_columns [t]                          -> the columns of t from information_schema, in order
#   MONTH('text') / YEAR('text')            -> the text read as SQL Server reads a date string
#   'M/d/yyyy[ h:mm[:ss][ AM|PM]]'          -> 'yyyy-MM-dd[ HH:mm:ss]', as SQL Server (us_english)
#                                              converts such a text where it meets a datetime
#   [name]                                  -> `name`
import re
import socket
import sys
import threading
from datetime import datetime

LISTEN = ('127.0.0.1', 3398)
SERVER = ('127.0.0.1', 3399)
COM_QUERY, COM_STMT_PREPARE = 3, 22
CLIENT_COMPRESS, CLIENT_SSL = 0x20, 0x800


def literal_spans(sql):
    """Start and end of each quoted literal ('...', "...", `...`) in sql. A backslash is a plain
    character, as in SQL Server (the main database runs with NO_BACKSLASH_ESCAPES)."""
    spans, i, n = [], 0, len(sql)
    while i < n:
        q = sql[i]
        if q in "'\"`":
            j = i + 1
            while j < n:
                if sql[j] == q:
                    if j + 1 < n and sql[j + 1] == q:
                        j += 2
                        continue
                    break
                j += 1
            spans.append((i, j + 1))
            i = j + 1
        else:
            i += 1
    return spans


def outside(sql, pattern):
    """Matches of pattern that do not start inside a literal."""
    spans = literal_spans(sql)
    return [m for m in re.finditer(pattern, sql, re.I)
            if not any(a <= m.start() < b for a, b in spans)]


def argument(sql, i):
    """The text from i up to the next top-level ',' or ')', and the index of that character."""
    depth, j, spans = 0, i, literal_spans(sql[i:])
    while j < len(sql):
        span = next((b for a, b in spans if a == j - i), None)
        if span:
            j = i + span
            continue
        c = sql[j]
        if c == '(':
            depth += 1
        elif c == ')' and depth == 0 or c == ',' and depth == 0:
            return sql[i:j], j
        elif c == ')':
            depth -= 1
        j += 1
    return None, j


def replace_calls(sql, head, build):
    """Replaces each call that starts with pattern head (ending after its first '(' and any
    leading arguments) by build(args); build returns None to leave a call as it is."""
    for m in reversed(outside(sql, head)):
        args, j = [], m.end()
        while True:
            a, j = argument(sql, j)
            if a is None:
                break
            args.append(a.strip())
            if sql[j] == ')':
                new = build(m, args)
                if new is not None:
                    sql = sql[:m.start()] + new + sql[j + 1:]
                break
            j += 1
    return sql


def as_datetime(x):
    # SQL Server styles 100 (mon dd yyyy hh:miAM) and 109 (mon dd yyyy hh:mi:ss:mmmAM); a time
    # alone falls on 1900-01-01 as in SQL Server.
    t = "TIMESTAMP('1900-01-01', STR_TO_DATE({0}, '{1}'))"
    d = "STR_TO_DATE({0}, '{1}')"
    forms = [t.format(x, '%l:%i:%s %p'), t.format(x, '%l:%i %p'), d.format(x, '%b %e %Y %l:%i:%s:%f%p'),
             d.format(x, '%b %e %Y %l:%i%p'), t.format(x, '%H:%i:%s'), 'CAST({0} AS DATETIME)'.format(x)]
    return 'COALESCE(' + ', '.join(forms) + ')'


def sql_server_date(text):
    """The ISO form of a date string as SQL Server (us_english) reads it, or None."""
    s = ' '.join(text.split())
    for f in ('%d-%b-%Y', '%d-%b-%Y %I:%M:%S %p', '%d-%b-%Y %H:%M:%S', '%m/%d/%Y',
              '%m/%d/%Y %I:%M:%S %p', '%m/%d/%Y %H:%M:%S', '%m/%d/%Y %I:%M %p', '%m/%d/%Y %H:%M',
              '%b %d %Y', '%b %d %Y %I:%M%p'):
        try:
            return datetime.strptime(s, f).strftime('%Y-%m-%d %H:%M:%S')
        except ValueError:
            pass
    return None


US_DATE = re.compile(r'\d{1,2}/\d{1,2}/\d{4}(\s+\d{1,2}:\d{2}(:\d{2})?(\s+[AP]M)?)?', re.I)


def us_date(text):
    """The ISO form of text when it is a whole US date or date-time (spaces around it aside, as
    SQL Server reads it), or None."""
    m = US_DATE.fullmatch(text.strip())
    iso = m and sql_server_date(text)
    return iso and (iso if m.group(1) else iso[:10])


def rewrite(sql):
    # SELECT TOP n at the head of the statement
    m = re.match(r'(\s*select\s+(?:distinct\s+)?)top\s*\(?\s*(\d+)\s*\)?\s', sql, re.I)
    if m:
        body = sql[m.end():].rstrip()
        end = ';' if body.endswith(';') else ''
        sql = m.group(1) + body[:len(body) - len(end)] + ' LIMIT ' + m.group(2) + end

    def convert(m, args):
        if len(args) == 3 and re.fullmatch(r'datetime', args[0], re.I) and args[2] in ('100', '109'):
            return as_datetime(args[1])
        if len(args) == 3 and re.fullmatch(r'n?varchar\s*\(\s*\d+\s*\)', args[0], re.I) and args[2] == '120':
            return "DATE_FORMAT(%s, '%%Y-%%m-%%d %%H:%%i:%%s')" % args[1]
        return None
    sql = replace_calls(sql, r'\bconvert\s*\(', convert)

    def month_year(m, args):
        if len(args) == 1 and re.fullmatch(r"'[^']*'", args[0]):
            iso = sql_server_date(args[0][1:-1])
            if iso:
                return "%s('%s')" % (m.group(1), iso)
        return None
    sql = replace_calls(sql, r'\b(month|year)\s*\(', month_year)

    m = re.fullmatch(r"\s*sp_columns\s+(\[(?:[^\]]|\]\])+\]|'[^']*'|\w+)\s*;?\s*", sql, re.I)
    if m:
        t = m.group(1)
        t = t[1:-1].replace(']]', ']') if t[0] == '[' else t.strip("'")
        sql = ("SELECT TABLE_SCHEMA AS TABLE_QUALIFIER, 'dbo' AS TABLE_OWNER, TABLE_NAME, "
               "COLUMN_NAME, DATA_TYPE AS TYPE_NAME, IF(IS_NULLABLE = 'YES', 1, 0) AS NULLABLE, "
               "ORDINAL_POSITION, IS_NULLABLE FROM information_schema.COLUMNS "
               "WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = '%s' ORDER BY ORDINAL_POSITION"
               % t.replace("'", "''"))

    for m in reversed(outside(sql, r'\[((?:[^\]]|\]\])+)\]')):
        sql = sql[:m.start()] + '`' + m.group(1).replace(']]', ']').replace('`', '``') + '`' + sql[m.end():]

    for a, b in reversed(literal_spans(sql)):
        iso = sql[a] == "'" and us_date(sql[a + 1:b - 1])
        if iso:
            sql = sql[:a] + "'" + iso + "'" + sql[b:]
    return sql


def packets(sock):
    """Yields (sequence id, payload) of each packet read from sock."""
    buf = b''
    while True:
        while len(buf) >= 4 and len(buf) >= 4 + int.from_bytes(buf[:3], 'little'):
            n = int.from_bytes(buf[:3], 'little')
            yield buf[3], buf[4:4 + n]
            buf = buf[4 + n:]
        data = sock.recv(65536)
        if not data:
            return
        buf += data


def packet(seq, payload):
    return len(payload).to_bytes(3, 'little') + bytes([seq]) + payload


def close(*socks):
    for s in socks:
        try:
            s.shutdown(socket.SHUT_RDWR)
        except OSError:
            pass
        s.close()


def client_to_server(client, server, state):
    continued = False
    try:
        for seq, payload in packets(client):
            if seq == 0 and not continued:
                state['lead'] = state['shift'] = 0
                if payload[:1] in (bytes([COM_QUERY]), bytes([COM_STMT_PREPARE])) and len(payload) < 0xFFFFFF:
                    sql = payload[1:].decode('utf-8', 'surrogateescape')
                    new = rewrite(sql)
                    if new != sql:
                        payload = payload[:1] + new.encode('utf-8', 'surrogateescape')
                        # MariaDB's ODBC driver sends sp_columns as a statement without a result
                        # and would be left out of step by one; an OK saying that more results
                        # follow lets it pass over the result.
                        state['lead'] = bool(payload[:1] == bytes([COM_QUERY]) and re.match(r'\s*sp_columns\b', sql, re.I))
            continued = len(payload) == 0xFFFFFF
            server.sendall(packet(seq, payload))
    except OSError:
        pass
    finally:
        close(client, server)


def server_to_client(server, client, state):
    try:
        reply = packets(server)
        seq, payload = next(reply)
        if payload[:1] == b'\x0a':
            # the greeting offers no TLS and no compression, so the packets stay readable here
            at = payload.index(b'\x00', 1) + 1 + 4 + 8 + 1
            caps = int.from_bytes(payload[at:at + 2], 'little') & ~(CLIENT_SSL | CLIENT_COMPRESS)
            payload = payload[:at] + caps.to_bytes(2, 'little') + payload[at + 2:]
        client.sendall(packet(seq, payload))
        for seq, payload in reply:
            if state['lead'] and not state['shift']:
                # an empty OK saying that more results follow (autocommit, more results exist)
                client.sendall(packet(seq, b'\x00\x00\x00\x0a\x00\x00\x00\x00'))
                state['shift'] = 1
            client.sendall(packet((seq + state['shift']) % 256, payload))
    except (OSError, StopIteration):
        pass
    finally:
        close(client, server)


def main():
    listener = socket.socket()
    listener.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    listener.bind(LISTEN)
    listener.listen(32)
    while True:
        client, _ = listener.accept()
        try:
            server = socket.create_connection(SERVER)
        except OSError as e:
            print('sqlbridge: MariaDB not reachable: %s' % e, file=sys.stderr)
            client.close()
            continue
        for s in (client, server):
            s.setsockopt(socket.IPPROTO_TCP, socket.TCP_NODELAY, 1)
        state = {'lead': 0, 'shift': 0}
        threading.Thread(target=client_to_server, args=(client, server, state), daemon=True).start()
        threading.Thread(target=server_to_client, args=(server, client, state), daemon=True).start()


if __name__ == '__main__':
    main()
