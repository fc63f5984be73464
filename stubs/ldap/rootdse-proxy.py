#!/usr/bin/env python3
"""Stand-in part of the domain controller: an LDAP proxy in front of the slapd stand-in.

An Active Directory domain controller answers a search with the base DN "RootDSE" (any case), which is what
Mono's System.DirectoryServices sends for "LDAP://<server>/RootDSE", as the root DSE. slapd rejects that DN.
This proxy listens where start-slapd.sh says the server is, passes every byte on to slapd (over its
ldapi:// socket in the data folder) and back, and rewrites only a SearchRequest whose baseObject is
"rootDSE" (any case) into one with the empty DN, re-encoding the BER lengths of the search request and of
its LDAPMessage. Everything else (binds, other operations, controls) goes through unchanged.

    python3 rootdse-proxy.py <listen host> <listen port> <slapd ldapi socket path>

Python 3 standard library only.
"""
import asyncio
import sys

ROOTDSE = b"rootdse"


def read_length(buf, pos):
    """BER length at buf[pos]: (length, position after it); None if incomplete; raises ValueError if unusable."""
    if pos >= len(buf):
        return None
    first = buf[pos]
    if first < 0x80:
        return first, pos + 1
    count = first & 0x7F
    if count == 0 or count > 4:  # indefinite form (not allowed in LDAP) or absurd
        raise ValueError("unsupported BER length")
    if pos + 1 + count > len(buf):
        return None
    return int.from_bytes(buf[pos + 1:pos + 1 + count], "big"), pos + 1 + count


def encode_length(n):
    if n < 0x80:
        return bytes([n])
    body = n.to_bytes((n.bit_length() + 7) // 8, "big")
    return bytes([0x80 | len(body)]) + body


def tlv(buf, pos, end):
    """(tag, content start, content end) of the element at buf[pos]; raises ValueError if it overruns end."""
    if pos >= end or buf[pos] & 0x1F == 0x1F:  # multi-byte tags do not occur in LDAP
        raise ValueError("bad tag")
    got = read_length(buf, pos + 1)
    if got is None:
        raise ValueError("truncated")
    length, start = got
    if start + length > end:
        raise ValueError("overrun")
    return buf[pos], start, start + length


def rewrite(message):
    """The LDAPMessage (one whole TLV) with a rootDSE search base replaced by the empty DN, else unchanged."""
    try:
        tag, start, end = tlv(message, 0, len(message))
        if tag != 0x30:
            return message
        _, _, after_id = tlv(message, start, end)             # messageID
        op_tag, op_start, op_end = tlv(message, after_id, end)  # protocolOp
        if op_tag != 0x63:                                       # [APPLICATION 3] SearchRequest
            return message
        base_tag, base_start, base_end = tlv(message, op_start, op_end)
        if base_tag != 0x04 or message[base_start:base_end].lower() != ROOTDSE:
            return message
        op_body = b"\x04\x00" + message[base_end:op_end]
        op = b"\x63" + encode_length(len(op_body)) + op_body
        body = message[start:after_id] + op + message[op_end:end]  # messageID, new op, controls if any
        return b"\x30" + encode_length(len(body)) + body
    except ValueError:
        return message


def op_tag(message):
    """The tag of the protocolOp of an LDAPMessage, or None."""
    try:
        _, start, end = tlv(message, 0, len(message))
        _, _, after_id = tlv(message, start, end)
        return tlv(message, after_id, end)[0]
    except ValueError:
        return None


async def client_to_server(reader, writer):
    buf = b""
    passthrough = False
    while True:
        data = await reader.read(65536)
        if not data:
            break
        if passthrough:
            writer.write(data)
            await writer.drain()
            continue
        buf += data
        out = []
        while buf:
            if buf[0] != 0x30:  # not an LDAPMessage (e.g. after StartTLS): hand on the rest as it is
                passthrough = True
                break
            try:
                got = read_length(buf, 1)
            except ValueError:
                passthrough = True
                break
            if got is None:
                break
            length, start = got
            if len(buf) < start + length:
                break
            message, buf = buf[:start + length], buf[start + length:]
            out.append(rewrite(message))
            if op_tag(message) == 0x77:
                # An ExtendedRequest (StartTLS, say) may turn what follows into something other than LDAP.
                passthrough = True
            if passthrough:
                break
        if passthrough:
            out.append(buf)
            buf = b""
        if out:
            writer.write(b"".join(out))
            await writer.drain()
    if buf:
        writer.write(buf)
        await writer.drain()


async def server_to_client(reader, writer):
    while True:
        data = await reader.read(65536)
        if not data:
            break
        writer.write(data)
        await writer.drain()


async def pump(task_coro, writer):
    try:
        await task_coro
    except (ConnectionError, OSError):
        pass
    finally:
        try:
            if writer.can_write_eof():
                writer.write_eof()
        except (ConnectionError, OSError, RuntimeError):
            pass


async def handle(client_reader, client_writer, socket_path):
    try:
        server_reader, server_writer = await asyncio.open_unix_connection(socket_path)
    except OSError:
        client_writer.close()
        return
    await asyncio.gather(
        pump(client_to_server(client_reader, server_writer), server_writer),
        pump(server_to_client(server_reader, client_writer), client_writer),
    )
    for w in (server_writer, client_writer):
        try:
            w.close()
        except (ConnectionError, OSError):
            pass


async def main(host, port, socket_path):
    server = await asyncio.start_server(lambda r, w: handle(r, w, socket_path), host, port)
    async with server:
        await server.serve_forever()


if __name__ == "__main__":
    if len(sys.argv) != 4:
        sys.exit(__doc__)
    try:
        asyncio.run(main(sys.argv[1], int(sys.argv[2]), sys.argv[3]))
    except KeyboardInterrupt:
        pass
