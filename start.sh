#!/bin/sh
# Builds the site and serves src/ at http://127.0.0.1:8080/: nginx hands requests to mono-fastcgi-server4.
set -e
cd "$(dirname "$0")/src"
dotnet build
pkill -f fastcgi-mono-server4 || true
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD" /socket=tcp:127.0.0.1:9000 >/tmp/fastcgi-mono.log 2>&1 &
cat >/etc/nginx/conf.d/site.conf <<CONF
server {
	listen 127.0.0.1:8080;
	root $PWD;
	location / {
		include fastcgi_params;
		fastcgi_param PATH_INFO "";
		fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
		fastcgi_pass 127.0.0.1:9000;
	}
}
CONF
nginx -s reload 2>/dev/null || nginx
