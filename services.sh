# Sourced by test.sh and start.sh: installs what is missing, starts MariaDB with the schema loaded,
# puts FWSettings.ini where the program reads it and builds the program.
set -e
cd "$(dirname "${BASH_SOURCE[0]}")"

packages="mono-devel libmono-system-windows-forms4.0-cil libmono-system-data4.0-cil odbc-mariadb unixodbc mariadb-server xvfb xauth"
if ! dpkg -s $packages >/dev/null 2>&1; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi

if ! mysqladmin -uroot status >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 60); do mysqladmin -uroot status >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -uroot < src/schema.sql

# The program reads FWSettings.ini from the root of its drive; on Linux that is "/" and the first
# letter of the folder it runs from.
drive="/$(pwd | cut -c2)"
mkdir -p "$drive" && cp src/FWSettings.ini "$drive/"
export ODBCINI="$PWD/src/odbc.ini"

dotnet build -v q src/App.vbproj
