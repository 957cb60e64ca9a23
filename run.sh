#!/usr/bin/env bash
# bash run.sh test | start | checker -- see README.md.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
STATE=/tmp/devinbox
MAILUSER=devinbox
MAILPASS=devinbox1
PORT=8080

install() {
    local pkgs="mono-devel mono-fastcgi-server4 nginx-light postfix dovecot-pop3d xvfb xauth xdg-utils curl"
    dpkg -s $pkgs >/dev/null 2>&1 && return
    echo "postfix postfix/main_mailer_type select Local only" | debconf-set-selections
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $pkgs
}

build() {
    dotnet build Mail.sln -nologo -v q
}

# postfix (SMTP, port 25) and dovecot (POP3, port 110) on loopback, with one mailbox user.
mailservers() {
    id $MAILUSER >/dev/null 2>&1 || useradd -m $MAILUSER
    echo "$MAILUSER:$MAILPASS" | chpasswd
    postconf -e 'home_mailbox = Maildir/' 'inet_interfaces = loopback-only'
    postfix stop >/dev/null 2>&1 || true
    postfix start >/dev/null 2>&1
    sed -i 's|^#\?mail_location =.*|mail_location = maildir:~/Maildir|' /etc/dovecot/conf.d/10-mail.conf
    sed -i 's|^#\?listen =.*|listen = 127.0.0.1|' /etc/dovecot/dovecot.conf
    doveadm stop >/dev/null 2>&1 || true
    sleep 1
    dovecot >/dev/null 2>&1
}

# The web root served by fastcgi-mono-server4 behind nginx on 127.0.0.1.
webserver() {
    mkdir -p $STATE
    cat > $STATE/nginx.conf <<CONF
pid $STATE/nginx.pid;
error_log $STATE/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $STATE; fastcgi_temp_path $STATE; proxy_temp_path $STATE; uwsgi_temp_path $STATE; scgi_temp_path $STATE;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT/001_devInbox/src/devInbox;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
    pkill -f fastcgi-mono-server4 || true
    [ -f $STATE/nginx.pid ] && nginx -c $STATE/nginx.conf -s stop >/dev/null 2>&1 || true
    sleep 1
    nohup fastcgi-mono-server4 /socket=tcp:127.0.0.1:9000 /applications=/:$ROOT/001_devInbox/src/devInbox/ >$STATE/fastcgi.log 2>&1 &
    nginx -c $STATE/nginx.conf
    for i in $(seq 60); do
        curl -sf http://127.0.0.1:$PORT/login.aspx >/dev/null && return
        sleep 2
    done
    echo "the web host did not answer" >&2
    return 1
}

case "$1" in
test)
    install; build; mailservers; webserver
    set +e
    xvfb-run -a dotnet test Mail.sln --no-build 2>&1 | tee $STATE/test.log
    rc=${PIPESTATUS[0]}
    sum() { grep -o "$1: *[0-9]*" $STATE/test.log | awk '{ n += $2 } END { print n + 0 }'; }
    echo "$(sum Passed) passed, $(sum Failed) failed"
    exit $rc
    ;;
start)
    install; build; mailservers; webserver
    echo "Open http://127.0.0.1:$PORT/login.aspx"
    echo "Server: 127.0.0.1  User: $MAILUSER  Password: $MAILPASS"
    ;;
checker)
    install; build
    cd 002_Test/src/bin/Debug/net48
    if [ -n "$DISPLAY" ]; then exec mono Test.exe; else exec xvfb-run -a mono Test.exe; fi
    ;;
*)
    echo "usage: bash run.sh test | start | checker" >&2
    exit 2
    ;;
esac
