#!/usr/bin/env bash
# ./run.sh start: builds the site and serves it on http://127.0.0.1:8080/ until Ctrl-C, with a
# private MariaDB (the schema loaded anew) and the SQL Server stand-in in front of it.
# ./run.sh test: builds, starts the same, runs the tests and ../shared/size, stops all.
# Everything runs from .run/ (logs too) and is stopped by PID on exit.
set -u
cd "$(dirname "$0")"
top=$PWD run=$PWD/.run
DB_PORT=13306 TDS_PORT=14330 FCGI_PORT=9000 WEB_PORT=8080
export MONO_IOMAP=all PATH="$top/stubs:$PATH"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT

projects="src/UsersOnline.vbproj stubs/SqlServer/SqlServer.vbproj"
[ "${1:-}" = test ] && projects+=" tests/Tests.vbproj"
for p in $projects; do
    dotnet build "$p" -nologo -v q -clp:ErrorsOnly || exit 1
done
rm -rf "$run" && mkdir -p "$run/nginx"

# MariaDB, then the schema; the user is the one of web.config's CSMain.
mariadb-install-db --no-defaults --datadir="$run/db" >"$run/mariadb.log" 2>&1 || exit 1
/usr/sbin/mariadbd --no-defaults --user=root --datadir="$run/db" --socket="$run/db.sock" --skip-name-resolve --bind-address=127.0.0.1 --port=$DB_PORT >>"$run/mariadb.log" 2>&1 &
pids+=($!)
for i in $(seq 60); do mariadb -uroot --socket="$run/db.sock" -e "" 2>/dev/null && break; sleep 0.5; done
mariadb -uroot --socket="$run/db.sock" -e "CREATE DATABASE UsersOnline CHARACTER SET utf8mb4;
    CREATE USER usersonline IDENTIFIED BY 'usersonline'; GRANT ALL ON UsersOnline.* TO usersonline;" &&
mariadb -uroot --socket="$run/db.sock" UsersOnline <src/App_Data/UsersOnline.sql || exit 1

dotnet stubs/SqlServer/bin/SqlServer.dll $TDS_PORT $DB_PORT >"$run/sqlserver.log" 2>&1 &
pids+=($!)

mono /usr/lib/mono/4.5/fastcgi-mono-server4.exe --applications=/:"$top/src" --socket=tcp:127.0.0.1:$FCGI_PORT >"$run/fastcgi.log" 2>&1 &
pids+=($!)
cat >"$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/nginx/body;
    fastcgi_temp_path $run/nginx/fastcgi;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $top/src;
        index Default.aspx;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
/usr/sbin/nginx -e stderr -p "$run/nginx" -c "$run/nginx.conf" &
pids+=($!)

# The first request compiles the pages.
curl -sf -o /dev/null --retry 60 --retry-delay 2 --retry-connrefused http://127.0.0.1:$WEB_PORT/Default.aspx || { echo "the site did not start: see $run"; exit 1; }

if [ "${1:-}" = test ]; then
    mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Tests.dll
    rc=$?
    ../shared/size || rc=1
    exit $rc
fi
echo "Serving on http://127.0.0.1:$WEB_PORT/ (Ctrl-C stops)"
wait
