#!/usr/bin/env python3
"""Stand-in part of the domain controller: an LDAP proxy in front of the slapd stand-in.

An Active Directory domain controller answers a search with the base DN "RootDSE" (any case), which is what
Mono's System.DirectoryServices sends for "LDAP://<server>/RootDSE", as the root DSE. slapd rejects that DN.
This proxy listens where start-slapd.sh says the server is, passes every byte on to slapd (over its
ldapi:// socket in the data folder) and back, and rewrites only a SearchRequest whose baseObject is
"rootDSE" (any case) into one with the empty DN, re-encoding the BER lengths of the search request and of
its LDAPMessage. A domain controller also takes a simple bind as "DOMAIN\\sAMAccountName" (DOMAIN being the
domain's NetBIOS or DNS name) or as "user@domain" (the userPrincipalName), where slapd takes only a DN: the
proxy looks such a name up in slapd (the crossRef of the domain, then the account in it) and hands the bind
on with the account's DN, so that slapd checks the password as for a DN; a name that fits no account gets
the answer a domain controller gives, invalid credentials. A domain controller also takes the base DN of a
search as "<SID=S-1-...>", the object that holds that SID: the proxy looks the SID up in slapd and hands the
search on with the object's DN; a SID that no object holds gets the answer a domain controller gives, no such
object. Everything else (other operations, controls) goes through unchanged.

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


def ber(tag, content):
    return bytes([tag]) + encode_length(len(content)) + content


def equals(attribute, value):
    """The LDAP filter (attribute=value), BER-encoded."""
    return ber(0xA3, ber(0x04, attribute) + ber(0x04, value))


async def read_message(reader, buf):
    """(one whole LDAPMessage, the bytes after it) read from reader after buf; raises ValueError at the end."""
    while True:
        got = read_length(buf, 1) if buf else None
        if got is not None and len(buf) >= got[1] + got[0]:
            return buf[:got[1] + got[0]], buf[got[1] + got[0]:]
        data = await reader.read(65536)
        if not data:
            raise ValueError("connection closed")
        buf += data


async def search(socket_path, base, scope, filter_, attributes):
    """The entries that slapd finds, as [(DN, {attribute in lower case: [values]})]."""
    body = (ber(0x04, base) + ber(0x0A, bytes([scope])) + ber(0x0A, b"\x00") + ber(0x02, b"\x00")
            + ber(0x02, b"\x00") + ber(0x01, b"\x00") + filter_ + ber(0x30, b"".join(ber(0x04, a) for a in attributes)))
    reader, writer = await asyncio.open_unix_connection(socket_path)
    entries, buf = [], b""
    try:
        writer.write(ber(0x30, ber(0x02, b"\x01") + ber(0x63, body)))
        await writer.drain()
        while True:
            message, buf = await read_message(reader, buf)
            _, start, end = tlv(message, 0, len(message))
            _, _, after_id = tlv(message, start, end)
            tag, op_start, op_end = tlv(message, after_id, end)
            if tag == 0x65:  # SearchResultDone
                return entries
            if tag != 0x64:  # a SearchResultReference
                continue
            _, dn_start, dn_end = tlv(message, op_start, op_end)
            _, pos, attrs_end = tlv(message, dn_end, op_end)
            values = {}
            while pos < attrs_end:
                _, attr_start, pos = tlv(message, pos, attrs_end)
                _, type_start, type_end = tlv(message, attr_start, pos)
                _, value_pos, values_end = tlv(message, type_end, pos)
                name = message[type_start:type_end].decode().lower()
                values[name] = []
                while value_pos < values_end:
                    _, value_start, value_pos = tlv(message, value_pos, values_end)
                    values[name].append(message[value_start:value_pos])
            entries.append((message[dn_start:dn_end], values))
    finally:
        writer.write(b"\x30\x05\x02\x01\x02\x42\x00")  # UnbindRequest
        writer.close()


async def root_dse(socket_path):
    """The naming contexts of the root DSE, as {attribute in lower case: [values]}."""
    return (await search(socket_path, b"", 0, ber(0x87, b"objectClass"),
                         [b"defaultNamingContext", b"configurationNamingContext"]))[0][1]


async def account_dn(socket_path, name):
    """The DN of the account that a bind names as DOMAIN\\sAMAccountName or user@domain, or None."""
    root = await root_dse(socket_path)
    if b"\\" in name:
        domain, account = name.split(b"\\", 1)
        crossrefs = await search(socket_path, root["configurationnamingcontext"][0], 2,
                                 ber(0xA0, equals(b"objectClass", b"crossRef")
                                     + ber(0xA1, equals(b"nETBIOSName", domain) + equals(b"dnsRoot", domain))),
                                 [b"nCName"])
        if len(crossrefs) != 1:
            return None
        found = await search(socket_path, crossrefs[0][1]["ncname"][0], 2, equals(b"sAMAccountName", account), [b"1.1"])
    else:
        found = await search(socket_path, root["defaultnamingcontext"][0], 2, equals(b"userPrincipalName", name), [b"1.1"])
    return found[0][0] if len(found) == 1 else None


async def map_bind(message, socket_path):
    """(the message for slapd, None), or (None, the BindResponse for the client) where a name fits no account.

    A simple bind whose name is DOMAIN\\sAMAccountName or user@domain goes on with the account's DN."""
    try:
        _, start, end = tlv(message, 0, len(message))
        _, _, after_id = tlv(message, start, end)
        _, op_start, op_end = tlv(message, after_id, end)
        _, _, version_end = tlv(message, op_start, op_end)
        _, name_start, name_end = tlv(message, version_end, op_end)
        name = message[name_start:name_end]
        if message[name_end] != 0x80 or not (b"\\" in name or (b"@" in name and b"=" not in name)):
            return message, None
        dn = await account_dn(socket_path, name)
    except (ValueError, IndexError, KeyError, OSError):
        return message, None
    if dn is None:  # resultCode 49, invalidCredentials
        return None, ber(0x30, message[start:after_id] + ber(0x61, b"\x0a\x01\x31\x04\x00\x04\x00"))
    op = ber(0x60, message[op_start:version_end] + ber(0x04, dn) + message[name_end:op_end])
    return ber(0x30, message[start:after_id] + op + message[op_end:end]), None


async def map_sid_base(message, socket_path):
    """(the message for slapd, None), or (None, the SearchResultDone for the client) where no object holds the SID.

    A SearchRequest whose base is "<SID=...>" goes on with the DN of the domain's object that holds the SID."""
    try:
        _, start, end = tlv(message, 0, len(message))
        _, _, after_id = tlv(message, start, end)
        _, op_start, op_end = tlv(message, after_id, end)
        _, base_start, base_end = tlv(message, op_start, op_end)
        base = message[base_start:base_end]
        if not (base[:5].upper() == b"<SID=" and base.endswith(b">")):
            return message, None
        root = await root_dse(socket_path)
        found = await search(socket_path, root["defaultnamingcontext"][0], 2, equals(b"objectSid", base[5:-1]), [b"1.1"])
    except (ValueError, IndexError, KeyError, OSError):
        return message, None
    if len(found) != 1:  # resultCode 32, noSuchObject, as a domain controller answers
        return None, ber(0x30, message[start:after_id] + ber(0x65, b"\x0a\x01\x20\x04\x00\x04\x00"))
    op = ber(0x63, ber(0x04, found[0][0]) + message[base_end:op_end])
    return ber(0x30, message[start:after_id] + op + message[op_end:end]), None


async def client_to_server(reader, writer, socket_path, client_writer):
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
            refusal = None
            if op_tag(message) == 0x60:  # BindRequest
                message, refusal = await map_bind(message, socket_path)
            elif op_tag(message) == 0x63:  # SearchRequest
                message, refusal = await map_sid_base(message, socket_path)
            if refusal is not None:
                client_writer.write(refusal)
                await client_writer.drain()
                continue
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
        pump(client_to_server(client_reader, server_writer, socket_path, client_writer), server_writer),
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
