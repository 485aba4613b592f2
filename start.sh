#!/bin/sh
# Installs what is missing, builds the site, starts PostgreSQL with the schema and serves the site on
# http://127.0.0.1:8080 through nginx and fastcgi-mono-server4.
set -e
cd "$(dirname "$0")"
site="$PWD/src"
packages="mono-devel mono-fastcgi-server4 nginx-light postgresql llvm curl"
dpkg -s $packages >/dev/null 2>&1 || {
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
}
dotnet build src

pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
if [ -z "$(runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'pharmacy'")" ]; then
    runuser -u postgres -- psql -c "CREATE ROLE pharmacy LOGIN PASSWORD 'pharmacy'" -c "CREATE DATABASE pharmacy OWNER pharmacy"
    PGPASSWORD=pharmacy psql -h 127.0.0.1 -U pharmacy -d pharmacy -v ON_ERROR_STOP=1 -f src/App_Data/Schema.sql
fi

pkill -f fastcgi-mono-server4 || true
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:9000 >src/obj/fastcgi.log 2>&1 &
cat >src/obj/nginx.conf <<CONF
pid $site/obj/nginx.pid;
events {}
http {
    server {
        listen 127.0.0.1:8080;
        root $site;
        location ~ ^/(bin|obj|App_Data)/ { return 403; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
nginx -c "$site/obj/nginx.conf" -s stop 2>/dev/null || true
nginx -c "$site/obj/nginx.conf" 2>>src/obj/nginx.log
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && exit 0
    sleep 1
done
echo "the site did not answer on http://127.0.0.1:8080" >&2
exit 1
