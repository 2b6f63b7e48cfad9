#!/usr/bin/env bash
# Starts a private MariaDB on 127.0.0.1:3307 (database pos, schema loaded), builds the page and serves
# the repository root with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080. Run again to restart.
set -e
cd "$(dirname "$0")"
root=$PWD run=$PWD/.run
mkdir -p "$run"
for f in "$run"/*.pid; do
    p=$(cat "$f" 2>/dev/null) && kill "$p" 2>/dev/null && while kill -0 "$p" 2>/dev/null; do sleep 0.2; done
    rm -f "$f"
done

[ -d "$run/db/mysql" ] || mariadb-install-db --user=root --datadir="$run/db" >/dev/null
setsid mariadbd --user=root --datadir="$run/db" --socket="$run/db.sock" --port=3307 --bind-address=127.0.0.1 \
    --pid-file="$run/db.pid" --log-error="$run/db.log" 2>/dev/null &
until mariadb --socket="$run/db.sock" -uroot -e '' 2>/dev/null; do sleep 0.5; done
mariadb --socket="$run/db.sock" -uroot -e "CREATE DATABASE IF NOT EXISTS pos;
    CREATE USER IF NOT EXISTS pos@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO pos@'127.0.0.1';"
mariadb --socket="$run/db.sock" -uroot pos < src/schema.sql

dotnet build src/App.vbproj -nologo -v q

setsid fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
events {}
http {
    client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run; uwsgi_temp_path $run; scgi_temp_path $run;
    access_log off;
    server {
        listen 127.0.0.1:8080;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME $root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$run/nginx.conf" -e "$run/nginx.log"
until curl -sf -o /dev/null http://127.0.0.1:8080/src/Logout.aspx; do sleep 1; done
echo "Serving http://127.0.0.1:8080/src/ApplyPromoToShop.aspx?PriceGroupID=1 (sign in: http://127.0.0.1:8080/stubs/SignIn.aspx?PriceGroupID=1)"
