#!/bin/sh
# Installs what the site needs, starts MariaDB and creates the database and user that src/App_Data/config.ini names.
set -e
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx-light mariadb-server
service mariadb start
c=$(grep -m1 '^0=' "$(dirname "$0")/src/App_Data/config.ini")
get() { echo "$c" | sed -n "s/.*$1=\([^;]*\).*/\1/p"; }
mariadb -e "CREATE DATABASE IF NOT EXISTS \`$(get Database)\`; CREATE USER IF NOT EXISTS '$(get 'User ID')'@'localhost' IDENTIFIED BY '$(get Password)'; GRANT ALL ON \`$(get Database)\`.* TO '$(get 'User ID')'@'localhost';"
