#!/bin/bash
# Starts a web app of the product the way IIS would serve it: nginx in front of fastcgi-mono-server4,
# both on 127.0.0.1, with IIS's APPL_MD_PATH passed to the app.
#   ./start-web.sh service   NewsService (005) on $NEWS_SERVICE_PORT (8080), with the OLAP stand-in
#                            (stubs/OlapServer) on $NEWS_OLAP_PORT (8093)
#   ./start-web.sh admin     NewsAdmin (001) on $NEWS_ADMIN_PORT (8081)
# Runs in the foreground until stopped (Ctrl-C or SIGTERM); builds first if the app's bin is missing.
set -e
cd "$(dirname "$0")"
root=$(pwd)
case "$1" in
  service) app=005_Ixnetra/web; name=NewsService; port=${NEWS_SERVICE_PORT:-8080}; fcgi=${NEWS_SERVICE_FCGI_PORT:-9080} ;;
  admin) app=001_IxnetraNewsAdmin/web; name=NewsAdmin; port=${NEWS_ADMIN_PORT:-8081}; fcgi=${NEWS_ADMIN_FCGI_PORT:-9081} ;;
  *) echo "usage: $0 service|admin" >&2; exit 2 ;;
esac
[ -d "$app/bin" ] || dotnet build Ixnetra.sln -nologo -v q
export MONO_IOMAP=all
run=$(mktemp -d /tmp/news-$1.XXXXXX)
mkdir -p "$run/tmp"
cat > "$run/nginx.conf" <<CONF
daemon off;
user $(id -un);
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  client_max_body_size 100m;
  client_body_temp_path $run/tmp/body;
  fastcgi_temp_path $run/tmp/fcgi;
  proxy_temp_path $run/tmp/proxy;
  uwsgi_temp_path $run/tmp/uwsgi;
  scgi_temp_path $run/tmp/scgi;
  server {
    listen 127.0.0.1:$port;
    root $root/$app;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_index Default.aspx;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_param APPL_MD_PATH /LM/W3SVC/1/ROOT/$name;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
pids=()
if [ "$1" = service ]; then
  mono stubs/OlapServer/bin/Debug/net48/OlapServer.exe ${NEWS_OLAP_PORT:-8093} > "$run/olap.log" 2>&1 &
  pids+=($!)
fi
trap 'kill "${pids[@]}" 2>/dev/null; wait; rm -rf "$run"' EXIT INT TERM
fastcgi-mono-server4 /applications=/:"$root/$app" /socket=tcp:127.0.0.1:$fcgi > "$run/fastcgi.log" 2>&1 &
pids+=($!)
nginx -c "$run/nginx.conf" &
pids+=($!)
echo "$name on http://127.0.0.1:$port/ (logs in $run)"
wait
