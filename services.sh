# Sourced by test.sh and start.sh: installs what is missing, starts MariaDB with the schema loaded,
# puts FWSettings.ini where the program reads it, builds the program and starts the dossier API
# stand-in.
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

for project in src/App.vbproj stubs/api/Api.vbproj; do
  built=$(dotnet build -nologo -v q "$project") || { echo "$built"; exit 1; }
done

# The dossier API stand-in, with the accounts and URLs of the program's settings. It keeps running,
# and keeps what it was sent, between runs; its log is stubs/api/bin/api.log.
if ! pgrep -f stubs/api/bin/Debug/net48/Api.exe >/dev/null; then
  (mono stubs/api/bin/Debug/net48/Api.exe src/bin/Debug/net48/App.exe.config > stubs/api/bin/api.log 2>&1 &)
  for i in $(seq 30); do grep -q Listening stubs/api/bin/api.log && break; sleep 1; done
fi
