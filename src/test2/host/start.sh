#!/usr/bin/env bash
# Serves the schedule web app at http://127.0.0.1:8088/ : builds it into src/test2/bin, starts
# fastcgi-mono-server4 on 127.0.0.1:9088 and nginx (nginx-site.conf) in front of it.
# Safe to run again: a server already running is kept (nginx reloads its site).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(dirname "$here")
run=/tmp/test2-host
mkdir -p "$run"
running() { [ -f "$1" ] && kill -0 "$(cat "$1")" 2>/dev/null; }

dotnet build "$root/App.vbproj" -c Release -v q -nologo -clp:"ErrorsOnly;NoSummary"

# A server left from another copy of the repository is replaced.
if running "$run/fastcgi.pid" && [ "$(cat "$run/root" 2>/dev/null)" != "$root" ]; then
  kill "$(cat "$run/fastcgi.pid")"
  for _ in $(seq 1 20); do running "$run/fastcgi.pid" || break; sleep 0.5; done
  ! running "$run/fastcgi.pid" || { kill -9 "$(cat "$run/fastcgi.pid")"; sleep 1; }
fi
if ! running "$run/fastcgi.pid"; then
  nohup fastcgi-mono-server4 --applications=/:"$root" --socket=tcp:127.0.0.1:9088 \
    --logfile="$run/fastcgi.log" --loglevels=Standard >"$run/fastcgi.out" 2>&1 </dev/null &
  echo $! > "$run/fastcgi.pid"
  echo "$root" > "$run/root"
fi

sed "s|@ROOT@|$root|" "$here/nginx-site.conf" > "$run/site.conf"
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log $run/nginx-access.log;
    include $run/site.conf;
}
CONF
if running "$run/nginx.pid"; then nginx -c "$run/nginx.conf" -s reload; else nginx -c "$run/nginx.conf"; fi

# The first request compiles the pages: wait until the error page answers.
for _ in $(seq 1 90); do
  curl -sf -o /dev/null http://127.0.0.1:8088/err_msg.aspx && { echo "schedule web app: http://127.0.0.1:8088/login.aspx"; exit 0; }
  sleep 1
done
echo "schedule web app did not answer; see $run/fastcgi.log" >&2
exit 1
