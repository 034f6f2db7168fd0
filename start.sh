#!/usr/bin/env bash
# Starts the demo site on http://localhost/ (port 80): builds what changed, then starts the SQL Server
# stand-in (stubs/sqlserver), fastcgi-mono-server4 and nginx. "./start.sh stop" ends all three.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
host=$top/DraneTec/host
export MONO_IOMAP=all

stop() {
    [ -f "$host/nginx.pid" ] && nginx -p "$host/../" -c host/nginx.conf -s stop 2>/dev/null || true
    for p in fastcgi sqlserver; do
        [ -f "$host/$p.pid" ] && kill "$(cat "$host/$p.pid")" 2>/dev/null || true
        rm -f "$host/$p.pid"
    done
}

wait_port() { # port, name, log
    for _ in $(seq 1 120); do
        (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
        sleep 0.5
    done
    echo "$2 did not start; its log:" >&2; cat "$3" >&2; return 1
}

if [ "${1:-}" = stop ]; then stop; exit 0; fi
stop
mkdir -p "$host/tmp"
dotnet build "$top/stubs/sqlserver" -nologo -v q
dotnet build "$top/DraneTec/src" -nologo -v q

dotnet "$top/stubs/sqlserver/bin/Debug/net10.0/SqlServerStandIn.dll" > "$host/sqlserver.log" 2>&1 &
echo $! > "$host/sqlserver.pid"
fastcgi-mono-server4 /applications=/:"$top/DraneTec/src" /socket=tcp:127.0.0.1:9000 > "$host/fastcgi.log" 2>&1 &
echo $! > "$host/fastcgi.pid"
wait_port 1433 "The SQL Server stand-in" "$host/sqlserver.log"
wait_port 9000 fastcgi-mono-server4 "$host/fastcgi.log"
# Its workers run as the user who starts it, so that they may write host/tmp inside a private checkout.
nginx -p "$host/../" -c host/nginx.conf -g "user $(id -un) $(id -gn);"
# The first request compiles the site; it is made here so that the site answers at once afterwards.
curl -s -o /dev/null --max-time 120 http://localhost/_default.aspx || true
echo "The demo site is on http://localhost/ (stop it with: $0 stop)"
