#!/usr/bin/env bash
# Stand-in for the domain controller: starts Debian's OpenLDAP slapd with the test domain corp.test, behind
# rootdse-proxy.py, which answers a search based at "RootDSE" with the root DSE, as AD does. slapd listens only
# on a socket in the data folder; the proxy listens on the port.
#   bash stubs/ldap/start-slapd.sh          start (loads the seed afresh), prints the server name to enter
#   bash stubs/ldap/start-slapd.sh stop     stop it
# The stand-in stands for the domain's DNS too: the program reaches the domain by its DNS name, each domain
# controller by its dNSHostName and pings the NetBIOS names, so where corp.test, dc01.corp.test, CORP or DC01
# doesn't resolve, one line naming them all on 127.0.0.1 is added to /etc/hosts (once; it stays).
# EVR_LDAP_PORT (default 389, or 3389 when another server holds 389) and EVR_LDAP_DATA (default /tmp/evreno-slapd) override port and data folder.
set -euo pipefail
DIR="$(cd "$(dirname "$0")" && pwd)"
PORT="${EVR_LDAP_PORT:-389}"
DATA="${EVR_LDAP_DATA:-/tmp/evreno-slapd}"
stop() {
    for f in proxy.pid slapd.pid; do
        if [ -f "$DATA/$f" ]; then
            pid="$(cat "$DATA/$f")"
            kill "$pid" 2>/dev/null || true
            for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
            rm -f "$DATA/$f"
        fi
    done
}
if [ "${1:-start}" = "stop" ]; then stop; exit 0; fi
stop
# A slapd of the system (Debian starts one when the package is installed) may hold port 389.
if [ -z "${EVR_LDAP_PORT:-}" ] && (exec 3<>"/dev/tcp/127.0.0.1/$PORT") 2>/dev/null; then PORT=3389; fi
NAMES="corp.test dc01.corp.test CORP DC01"
for n in $NAMES; do
    getent hosts "$n" >/dev/null || { echo "127.0.0.1 $NAMES" >> /etc/hosts || echo "start-slapd.sh: add \"127.0.0.1 $NAMES\" to /etc/hosts" >&2; break; }
done
rm -rf "$DATA"; mkdir -p "$DATA/db"
sed -e "s#@DIR@#$DIR#g" -e "s#@DATA@#$DATA#g" "$DIR/slapd.conf" > "$DATA/slapd.conf"
slapadd -q -f "$DATA/slapd.conf" -l "$DIR/seed.ldif"
SOCK="$DATA/ldapi"
slapd -f "$DATA/slapd.conf" -h "ldapi://${SOCK//\//%2F}"
PY=/usr/bin/python3; [ -x "$PY" ] || PY=python3
"$PY" "$DIR/rootdse-proxy.py" 127.0.0.1 "$PORT" "$SOCK" </dev/null >"$DATA/proxy.log" 2>&1 &
echo $! > "$DATA/proxy.pid"
for _ in $(seq 50); do
    if ldapsearch -x -H "ldap://127.0.0.1:$PORT" -s base -b "" defaultNamingContext >/dev/null 2>&1; then
        if [ "$PORT" = 389 ]; then echo "127.0.0.1"; else echo "127.0.0.1:$PORT"; fi
        exit 0
    fi
    sleep 0.1
done
echo "slapd did not answer on 127.0.0.1:$PORT" >&2; exit 1
