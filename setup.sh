#!/usr/bin/env bash
# Installs what the programs, the example and the tests need (Debian packages), builds everything
# and starts the services on this machine, each once: Xvfb with a window manager on a free display, MariaDB
# (database user subnotatio), the SQL Server stand-in on 127.0.0.1:14330 and aiosmtpd on
# 127.0.0.1:2525 (messages kept in /tmp/subnotatio-mail/new). Run as root from the repository's root.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p .run

packages="mono-complete xvfb xauth openbox poppler-utils openssl mariadb-server python3-aiosmtpd"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi

dotnet build Subnotatio.slnx -nologo -v q

listening() { (echo > "/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

# Xvfb takes the first free display and writes its number into .run/display, which test.sh reads.
if ! { [ -s .run/display ] && kill -0 "$(cat .run/xvfb.pid 2>/dev/null)" 2>/dev/null; }; then
    rm -f .run/display
    Xvfb -displayfd 3 -screen 0 1280x1024x24 3> .run/display > .run/xvfb.log 2>&1 &
    echo $! > .run/xvfb.pid
    for _ in $(seq 30); do [ -s .run/display ] && break; sleep 1; done
    [ -s .run/display ] || { cat .run/xvfb.log; exit 1; }
    # A window manager activates the window, as on a desktop; /noui closes the program on activation.
    DISPLAY=:$(cat .run/display) openbox > .run/openbox.log 2>&1 &
fi

if ! mariadb-admin ping --silent 2>/dev/null; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    mysqld_safe --user=mysql --bind-address=127.0.0.1 --port=3306 > .run/mariadb.log 2>&1 &
    for _ in $(seq 60); do mariadb-admin ping --silent 2>/dev/null && break; sleep 1; done
fi
mariadb -e "CREATE USER IF NOT EXISTS 'subnotatio'@'%' IDENTIFIED BY 'subnotatio';
            GRANT ALL ON subnotatio.* TO 'subnotatio'@'%';
            GRANT ALL ON subnotatio_test.* TO 'subnotatio'@'%';"

if ! listening 14330; then
    mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe 14330 > .run/sqlserver.log 2>&1 &
fi

if ! listening 2525; then
    /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox /tmp/subnotatio-mail > .run/smtp.log 2>&1 &
fi

for port in 14330 2525; do
    for _ in $(seq 30); do listening $port && break; sleep 1; done
done

# The example signs with this certificate; Mono reads only the old PKCS#12 format.
if [ ! -e .run/demo.pfx ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -subj "/CN=Subnotatio demo" -days 3650 \
        -keyout .run/demo.key -out .run/demo.crt 2>/dev/null
    openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 \
        -inkey .run/demo.key -in .run/demo.crt -passout pass:subnotatio -out .run/demo.pfx
fi
