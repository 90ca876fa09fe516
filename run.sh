#!/usr/bin/env bash
# Builds and serves the site on 127.0.0.1:8080, with an SMTP server on 127.0.0.1:2525 printing mail into .run/mail.log.
# "bash run.sh test" runs the tests against it, then stops it.
set -e
cd "$(dirname "$0")"
run=$PWD/.run
mkdir -p $run
ln -sf $PWD/stubs/vbnc /usr/bin/vbnc
dotnet build src/App.vbproj -nologo -v q
cat > $run/nginx.conf <<CONF
daemon off; pid $run/nginx.pid; error_log $run/nginx.log; events {}
http { access_log off; server { listen 127.0.0.1:8080; root $PWD/src; location / { include /etc/nginx/fastcgi_params;
  fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; fastcgi_pass 127.0.0.1:9000; } } }
CONF
trap 'kill $(jobs -p)' EXIT
python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:2525 > $run/mail.log 2>&1 &
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 > $run/mono.log 2>&1 &
nginx -c $run/nginx.conf &
for i in $(seq 120); do curl -sfo /dev/null 127.0.0.1:8080/Obsalia/Login.aspx && break; sleep 1; done
if [ "$1" = test ]; then MAIL_LOG=$run/mail.log dotnet test tests; else wait; fi
