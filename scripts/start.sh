#!/usr/bin/env bash
# Starts ValreMex on this machine (Debian, as root): installs what is missing, starts MariaDB with
# the module's database, builds the site and serves it through fastcgi-mono-server4 behind nginx.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
run=/tmp/valremex
port=8080

need=()
command -v mono >/dev/null || need+=(mono-devel)
command -v fastcgi-mono-server4 >/dev/null || need+=(mono-fastcgi-server4)
command -v nginx >/dev/null || need+=(nginx)
command -v mariadbd >/dev/null || need+=(mariadb-server)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends "${need[@]}"
fi

# The pages name tables in mixed case (Brand, ExchangeRate_Currency).
printf '[mysqld]\nlower_case_table_names=1\n' > /etc/mysql/mariadb.conf.d/60-valremex.cnf
if [ "$(mysql -Nse 'SELECT @@lower_case_table_names' 2>/dev/null)" != 1 ]; then service mariadb restart; fi
mysql <<'SQL'
CREATE DATABASE IF NOT EXISTS valremex;
CREATE USER IF NOT EXISTS 'valremex'@'127.0.0.1' IDENTIFIED BY 'YOUR_DB_PASSWORD';
GRANT ALL ON *.* TO 'valremex'@'127.0.0.1';
SQL
mysql valremex < "$root/src/App_Data/schema.sql"

dotnet build "$root/src/ValreMex.vbproj" -nologo -v q

mkdir -p "$run"
pkill -f fastcgi-mono-server4 || true
if [ -f "$run/nginx.pid" ]; then nginx -c "$run/nginx.conf" -s stop 2>/dev/null || rm -f "$run/nginx.pid"; fi
# The old host must let go of its ports before the new one binds them; the FastCGI connections it
# closed hold port 9000 (2328 in /proc/net/tcp) in TIME-WAIT (06) for up to a minute.
for _ in $(seq 350); do
  pgrep -f fastcgi-mono-server4 >/dev/null || [ -f "$run/nginx.pid" ] || grep -Eq '^ *[0-9]+: [0-9A-F]+:2328 [0-9A-F:]+ 06 ' /proc/net/tcp || break
  sleep 0.2
done
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $root/src;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
setsid fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 >"$run/mono.log" 2>&1 </dev/null &
nginx -c "$run/nginx.conf"
for _ in $(seq 120); do curl -sf -o /dev/null "http://127.0.0.1:$port/Default.aspx" && break; sleep 1; done
curl -sf -o /dev/null "http://127.0.0.1:$port/Default.aspx" || { tail -n 20 "$run/mono.log" "$run/nginx-error.log"; exit 1; }
echo "ValreMex is at http://127.0.0.1:$port/"
