#!/usr/bin/env bash
# Builds the site and starts it on http://localhost/garvonor/ with its stand-ins (see README.md).
# Run it again to end what it started before and start afresh, with deptdb made anew.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/run
mkdir -p "$RUN/ftp" "$RUN/tmp"
dotnet build WebApplication2 -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SqlServer -c Release -nologo -v q -clp:ErrorsOnly
grep -q 'dbserver.example' /etc/hosts || echo '127.0.0.1 dbserver.example mail.landenor.edu' >> /etc/hosts

for pidfile in "$RUN"/*.pid; do
  [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null || true
  rm -f "$pidfile"
done
sleep 1

pg_ctlcluster 15 main start 2>/dev/null || true
runuser -u postgres -- psql -q -c "CREATE ROLE \"$(id -un)\" SUPERUSER LOGIN" 2>/dev/null || true
runuser -u postgres -- psql -q -c "DROP DATABASE IF EXISTS deptdb WITH (FORCE)" -c "CREATE DATABASE deptdb"
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -d deptdb < WebService2/deptdb.sql

start() { local name=$1; shift; "$@" > "$RUN/$name.log" 2>&1 & echo $! > "$RUN/$name.pid"; }
start sqlserver dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll
start mail /usr/bin/python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:25
start ftp /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 21 -u alice -P wonderland -d "$RUN/ftp"
start mono env LC_ALL=en_US.UTF-8 fastcgi-mono-server4 --socket=tcp:127.0.0.1:9000 \
  --applications=/garvonor/WebApplication2:$ROOT/WebApplication2,/garvonor/WebService2:$ROOT/WebService2
nginx -p "$RUN/" -c "$ROOT/nginx.conf"

for i in $(seq 60); do
  curl -sf -o /dev/null http://localhost/garvonor/WebService2/Service1.asmx?wsdl &&
    curl -sf -o /dev/null http://localhost/garvonor/WebApplication2/WebForm7.aspx && exit 0
  sleep 2
done
echo "the site did not answer; see $RUN/*.log" >&2
exit 1
