#!/bin/bash
# Stand-in for an Active Directory domain controller: Debian's slapd as a plain process on
# 127.0.0.1 with the domain TEST.LOCAL (ad.schema, seed.ldif) in a data folder of its own.
#   slapd.sh start DATA_FOLDER [PORT]   fresh directory from seed.ldif; prints the port it listens on
#                                       (without PORT: a free one)
#   slapd.sh stop DATA_FOLDER
set -e
STUB=$(cd "$(dirname "$0")" && pwd)
DATA=${2:?usage: slapd.sh start|stop DATA_FOLDER [PORT]}

case "$1" in
start)
    mkdir -p "$DATA"
    DATA=$(cd "$DATA" && pwd)
    rm -rf "$DATA/db" && mkdir -p "$DATA/db"
    sed -e "s|@STUB@|$STUB|g" -e "s|@DATA@|$DATA|g" "$STUB/slapd.conf.in" > "$DATA/slapd.conf"
    slapadd -q -f "$DATA/slapd.conf" -l "$STUB/seed.ldif"
    for try in $(seq 1 20); do
        PORT=${3:-$((20000 + RANDOM % 40000))}
        # slapd binds its listener before it detaches: a port in use makes it fail here.
        if slapd -f "$DATA/slapd.conf" -h "ldap://127.0.0.1:$PORT/" 2>>"$DATA/slapd.log"; then
            for wait in $(seq 1 50); do
                ldapsearch -x -LLL -H "ldap://127.0.0.1:$PORT/" -s base -b "" namingContexts >/dev/null 2>&1 && { echo "$PORT"; exit 0; }
                sleep 0.1
            done
        fi
        [ -n "$3" ] && break
    done
    echo "slapd did not start (see $DATA/slapd.log)" >&2
    exit 1
    ;;
stop)
    if [ -f "$DATA/slapd.pid" ]; then
        PID=$(cat "$DATA/slapd.pid")
        kill "$PID" 2>/dev/null || true
        for wait in $(seq 1 50); do kill -0 "$PID" 2>/dev/null || break; sleep 0.1; done
        rm -f "$DATA/slapd.pid"
    fi
    ;;
*)
    echo "usage: slapd.sh start|stop DATA_FOLDER [PORT]" >&2
    exit 2
    ;;
esac
