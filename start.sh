#!/usr/bin/env bash
# Builds the page, creates its database from the schema and the sample data when it is missing,
# and serves src/ through mono-fastcgi-server4 behind nginx on 127.0.0.1 until it is stopped.
# Settings: PORT (default 8080), FCGI_PORT (default 9000) and DATABASE_FILE (the database's file
# in src/App_Data, default passwordlists.db).
set -euo pipefail
cd "$(dirname "$0")"
export PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9000} DATABASE_FILE=${DATABASE_FILE:-passwordlists.db}
site=$PWD/src

dotnet build stubs/SignIn/SignIn.vbproj --nologo -v:q
if [ ! -f "src/App_Data/$DATABASE_FILE" ]; then
    cat src/App_Data/schema.sql src/App_Data/sample-data.sql | sqlite3 "src/App_Data/$DATABASE_FILE"
fi

run=$(mktemp -d)
cat > "$run/nginx.conf" <<EOF
daemon off;
user $(id -un);
pid $run/nginx.pid;
error_log stderr;
events {}
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    server {
        listen 127.0.0.1:$PORT;
        root $site;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
EOF

fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:"$FCGI_PORT" &
servers=$!
nginx -c "$run/nginx.conf" -p "$run" &
servers="$servers $!"
trap 'kill $servers 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM

echo "Password Lists page: http://127.0.0.1:$PORT/admin/passwords/default.aspx"
echo "Sign in through the sign-in stand-in with a user ID of the database (admin holds the role):"
echo "  http://127.0.0.1:$PORT/signin.aspx?UserID=admin&ReturnURL=/admin/passwords/default.aspx"
wait
