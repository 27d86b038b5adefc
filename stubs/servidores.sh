#!/bin/bash
# Starts, in the background, the outside servers the program and its tests talk to, all on 127.0.0.1:
# MariaDB 3306 (stand-in databases: semilla.sql, nube.sql), the SQL Server stand-in 1433
# (SqlServerStandIn), FTP 2121 (pyftpdlib, user mall/mall, folder /tmp/ftpmall/ftp), SMTP 2525
# (aiosmtpd, mail in /tmp/ftpmall/correo.log) and the licence service stand-in 8733 (LicenciaServicio).
# A server already answering is left as it is. Returns once every port answers (bounded wait).
# Usage: stubs/servidores.sh [stop]      Logs and pids: /tmp/ftpmall/*.log, /tmp/ftpmall/*.pid
D=/tmp/ftpmall
S=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$D/ftp/ventas"

responde() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
esperar() { # port, seconds
  for _ in $(seq $(($2 * 5))); do responde "$1" && return 0; sleep 0.2; done
  echo "servidores.sh: port $1 does not answer (see $D/*.log)" >&2; return 1
}
lanzar() { # name, port, folder, command...
  local n=$1 p=$2 dir=$3; shift 3
  responde "$p" && return 0
  (cd "$dir" && { nohup "$@" >"$D/$n.log" 2>&1 & echo $! >"$D/$n.pid"; })
}
compilar() { # project file; builds when the exe is missing or older than a source
  local dir exe; dir=$(dirname "$1"); exe="$dir/bin/Debug/net48/$(basename "$1" .vbproj).exe"
  if [ ! -f "$exe" ] || [ -n "$(find "$dir" -name '*.vb*' -not -path '*/obj/*' -newer "$exe")" ]; then
    dotnet build -nologo -v q "$1" >>"$D/build.log" 2>&1 || { echo "servidores.sh: build of $1 failed (see $D/build.log)" >&2; return 1; }
  fi
}

if [ "$1" = stop ]; then
  for f in "$D"/*.pid; do
    [ -f "$f" ] || continue; p=$(cat "$f"); rm -f "$f"; kill "$p" 2>/dev/null
    for _ in $(seq 100); do kill -0 "$p" 2>/dev/null || break; sleep 0.2; done
  done
  exit 0
fi

# MariaDB: own data folder, loopback only, case-insensitive names, no ONLY_FULL_GROUP_BY
if ! responde 3306; then
  [ -d "$D/db/mysql" ] || mariadb-install-db --no-defaults --user=root --datadir="$D/db" --skip-test-db >"$D/mariadb-install.log" 2>&1
  lanzar mariadb 3306 "$D" /usr/sbin/mariadbd --no-defaults --user=root --datadir="$D/db" --port=3306 \
    --bind-address=127.0.0.1 --skip-name-resolve --socket="$D/mariadb.sock" --pid-file="$D/db/mariadbd.pid" --lower-case-table-names=1 \
    --sql-mode=ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION --character-set-server=utf8mb4 \
    --collation-server=utf8mb4_general_ci
  esperar 3306 60 || exit 1
  sql() { mariadb --no-defaults --socket="$D/mariadb.sock" -u root "$@"; }
  hay() { [ -n "$(sql -N -e "SHOW DATABASES LIKE '$1'")" ]; }
  hay empresa || sql <"$S/semilla.sql" >>"$D/mariadb.log" 2>&1
  [ -f "$S/nube.sql" ] && ! hay nube && sql <"$S/nube.sql" >>"$D/mariadb.log" 2>&1
fi

compilar "$S/SqlServerStandIn/SqlServerStandIn.vbproj" &&
  lanzar sqlserver 1433 "$S/SqlServerStandIn" mono bin/Debug/net48/SqlServerStandIn.exe 1433 3306
lanzar ftp 2121 "$D" /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 2121 -u mall -P mall -d "$D/ftp" -w
lanzar correo 2525 "$D" /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525
L="$S/LicenciaServicio/LicenciaServicio.vbproj"
[ -f "$L" ] && compilar "$L" && lanzar licencia 8733 "$S/LicenciaServicio" mono bin/Debug/net48/LicenciaServicio.exe 8733

r=0
for p in 1433 2121 2525 $([ -f "$L" ] && echo 8733); do esperar "$p" 30 || r=1; done
exit $r
