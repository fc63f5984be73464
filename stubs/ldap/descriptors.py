#!/usr/bin/env python3
"""Stand-in data: writes the nTSecurityDescriptor of each entry of seed.ldif, in binary (self-relative
SECURITY_DESCRIPTOR, base64 in the LDIF), as Active Directory stores it.

Each object gets the default DACL of its class (as AD's schema gives it, shortened), the explicit ACEs
listed in EXPLICIT, and the inheritable ACEs of its parents, marked inherited (ID), as AD propagates them:
an ACE with an inherited object type reaches only objects of that class and passes on through others.
The SACL is made the same way from the audit ACEs listed in AUDIT.
Owner and group are Domain Admins. Run it after changing the entries or the ACEs below:

    python3 stubs/ldap/descriptors.py        (rewrites stubs/ldap/seed.ldif in place)

Python 3 standard library only.
"""
import base64
import os
import re
import struct
import uuid

DOMAIN = "S-1-5-21-1111111111-2222222222-3333333333"
DA, DU = DOMAIN + "-512", DOMAIN + "-513"
SY, BA, AO, AU, PS, WD, ED, PW2K = "S-1-5-18", "S-1-5-32-544", "S-1-5-32-548", "S-1-5-11", "S-1-5-10", "S-1-1-0", "S-1-5-9", "S-1-5-32-554"
ALICE, BOB, SALES_TEAM, DEV_TEAM = DOMAIN + "-1103", DOMAIN + "-1104", DOMAIN + "-1106", DOMAIN + "-1107"

FULL, READ, CCDC, CR, RP_WP = 0xF01FF, 0x20094, 0x3, 0x100, 0x30
OI, CI, IO, ID = 0x1, 0x2, 0x8, 0x10
CLASS = {"user": "bf967aba-0de6-11d0-a285-00aa003049e2", "group": "bf967a9c-0de6-11d0-a285-00aa003049e2",
         "computer": "bf967a86-0de6-11d0-a285-00aa003049e2", "contact": "5cb41ed0-0e4c-11d0-a286-00aa003049e2",
         "organizationalUnit": "bf967aa5-0de6-11d0-a285-00aa003049e2"}
RESET_PASSWORD = "00299570-246d-11d0-a768-00aa006e0529"
CHANGE_PASSWORD = "ab721a53-1e2f-11d0-9819-00aa0040529b"
REPLICATING_CHANGES = "1131f6aa-9c07-11d1-f79f-00c04fc2dcd2"
MEMBER = "bf9679c0-0de6-11d0-a285-00aa003049e2"


def ace(sid, mask, flags=0, obj=None, inh=None, deny=False):
    return (sid, mask, flags, obj, inh, deny)


COMMON = [ace(DA, FULL), ace(SY, FULL), ace(AU, READ)]
DEFAULT = {
    "domainDNS": [ace(DA, 0xF01BD), ace(SY, FULL), ace(AU, READ), ace(BA, FULL, CI), ace(PW2K, READ, CI),
                  ace(ED, CR, 0, REPLICATING_CHANGES)],
    "organizationalUnit": COMMON + [ace(AO, CCDC, 0, CLASS["user"]), ace(AO, CCDC, 0, CLASS["group"]),
                                    ace(AO, CCDC, 0, CLASS["computer"])],
    "user": COMMON + [ace(AO, FULL), ace(PS, READ), ace(WD, CR, 0, CHANGE_PASSWORD), ace(PS, CR, 0, CHANGE_PASSWORD)],
    "group": COMMON + [ace(AO, FULL)],
    "computer": COMMON + [ace(AO, FULL), ace(PS, READ)],
    "contact": COMMON + [ace(AO, FULL)],
}
# ACEs beyond the defaults, so that each kind of permission report finds something.
EXPLICIT = {
    # Bob Baker: Full Control and Reset Password on the user objects in Sales.
    "OU=Sales,DC=corp,DC=test": [ace(BOB, FULL, CI | IO, None, CLASS["user"]),
                                 ace(BOB, CR, CI | IO, RESET_PASSWORD, CLASS["user"])],
    # Dev Team: Create and Delete User objects in Engineering and below.
    "OU=Engineering,DC=corp,DC=test": [ace(DEV_TEAM, CCDC, CI, CLASS["user"])],
    # Alice Archer: Full Control on the Sales Team group; Sales Team may change its own members.
    "CN=Sales Team,OU=Sales,DC=corp,DC=test": [ace(ALICE, FULL), ace(SALES_TEAM, RP_WP, 0, MEMBER)],
    # Domain Users are denied resetting Carol Chen's password.
    "CN=Carol Chen,OU=Dev,OU=Engineering,DC=corp,DC=test": [ace(DU, CR, 0, RESET_PASSWORD, deny=True)],
}


# Audit ACEs (SACL), so that the auditing reports find something; SUCCESS and FAILURE are their ACE flags.
SUCCESS, FAILURE = 0x40, 0x80
AUDIT = {
    # The domain users' successful writes, deletions and permission changes, in the whole domain.
    "DC=corp,DC=test": [ace(DU, 0x20 | 0x10000 | 0x40000, CI | SUCCESS)],
    # Bob Baker's failed password resets on the user objects in Sales.
    "OU=Sales,DC=corp,DC=test": [ace(BOB, CR, CI | IO | FAILURE, RESET_PASSWORD, CLASS["user"])],
}


def sid_bytes(sid):
    parts = [int(p) for p in sid.split("-")[1:]]
    return struct.pack("<BB", parts[0], len(parts) - 2) + parts[1].to_bytes(6, "big") + b"".join(struct.pack("<I", p) for p in parts[2:])


def ace_bytes(a, audit=False):
    sid, mask, flags, obj, inh, deny = a
    if obj or inh:
        body = struct.pack("<II", mask, (1 if obj else 0) | (2 if inh else 0))
        body += (uuid.UUID(obj).bytes_le if obj else b"") + (uuid.UUID(inh).bytes_le if inh else b"") + sid_bytes(sid)
        kind = 7 if audit else 6 if deny else 5
    else:
        body = struct.pack("<I", mask) + sid_bytes(sid)
        kind = 2 if audit else 1 if deny else 0
    return struct.pack("<BBH", kind, flags, 4 + len(body)) + body


def acl_bytes(aces, audit=False):
    body = b"".join(ace_bytes(a, audit) for a in aces)
    return struct.pack("<BBHHH", 4, 0, 8 + len(body), len(aces), 0) + body


def descriptor(aces, audits):
    owner = sid_bytes(DA)
    sacl = acl_bytes(audits, True) if audits else b""
    control = 0x8404 | (0x810 if audits else 0)  # SACL present and auto-inherited where there is one
    offset = 20 + 2 * len(owner)
    return (struct.pack("<BBHIIII", 1, 0, control, 20, 20 + len(owner), offset if audits else 0, offset + len(sacl))
            + owner + owner + sacl + acl_bytes(aces))


def inherited(parent_aces, cls):
    """The ACEs that an object of class cls takes from its parent's DACL."""
    out = []
    for a in parent_aces:
        sid, mask, flags, obj, inh, deny = a
        if not flags & (CI | OI):
            continue
        if flags & 0x4:  # no propagate
            flags &= ~(CI | OI)
        if inh and inh != CLASS.get(cls):
            out.append((sid, mask, (flags & (CI | OI | SUCCESS | FAILURE)) | IO | ID, obj, inh, deny))
        else:
            out.append((sid, mask, (flags & ~IO) | ID, obj, inh, deny))
    return out


def main():
    path = os.path.join(os.path.dirname(os.path.abspath(__file__)), "seed.ldif")
    text = open(path).read()
    records = text.rstrip("\n").split("\n\n")
    dacls, sacls = {}, {}
    out = []
    for rec in records:
        lines = [l for l in rec.split("\n") if not l.startswith("nTSecurityDescriptor:")]
        dn = next((l[4:] for l in lines if l.startswith("dn: ")), None)
        if dn is None:
            out.append("\n".join(lines))
            continue
        cls = [l.split(": ", 1)[1] for l in lines if l.startswith("objectClass: ")][-1]
        parent = dn.split(",", 1)[1] if "," in dn else ""
        own = DEFAULT.get(cls, COMMON) + EXPLICIT.get(dn, [])
        # AD's canonical order: explicit ACEs first (deny before allow), then the inherited ones.
        own = sorted(own, key=lambda a: 0 if a[5] else 1)
        dacl = own + inherited(dacls.get(parent, []), cls)
        dacls[dn] = dacl
        sacl = AUDIT.get(dn, []) + inherited(sacls.get(parent, []), cls)
        sacls[dn] = sacl
        value = base64.b64encode(descriptor(dacl, sacl)).decode()
        at = max(i for i, l in enumerate(lines) if l.startswith(("objectCategory:", "dn:")))
        lines.insert(at + 1, "nTSecurityDescriptor:: " + value)
        out.append("\n".join(lines))
    open(path, "w").write("\n\n".join(out) + "\n")


if __name__ == "__main__":
    main()
