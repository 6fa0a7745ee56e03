#!/bin/bash
# Builds the site and starts it on this machine: the SQL Server stand-in (stubs/SqlServer), Mono's
# FastCGI server and nginx. The data of the last run stay in run/data; "./start.sh --reset" begins
# again from the seed. "./start.sh --stop" only stops what an earlier start left running.
set -e
cd "$(dirname "$0")"
for p in run/*.pid; do [ -f "$p" ] && kill "$(cat "$p")" 2>/dev/null; rm -f "$p"; done
[ "$1" = "--stop" ] && exit 0
[ "$1" = "--reset" ] && rm -rf run/data
mkdir -p run/data run/log run/nginx
dotnet build src -v q -nologo
dotnet build stubs/SqlServer -v q -nologo
sleep 1
nohup mono stubs/SqlServer/bin/SqlServer.exe 1433 run/data stubs/SqlServer/seed sa 'Pulpit#2026' > run/sqlserver.log 2>&1 &
echo $! > run/sqlserver.pid
PATH="$PWD/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 > run/fastcgi.log 2>&1 &
echo $! > run/fastcgi.pid
nginx -p "$PWD/" -c nginx.conf
for i in $(seq 1 120); do
    curl -sf -o /dev/null -m 60 http://127.0.0.1:8080/Logowanie.aspx && break
    sleep 1
done
curl -sf -o /dev/null -m 60 http://127.0.0.1:8080/ || { echo "The site does not answer: see run/fastcgi.log" >&2; exit 1; }
echo "Pulpit premiowy: http://127.0.0.1:8080/"
