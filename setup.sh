#!/usr/bin/env bash
# Makes this Debian machine ready for DataImport, with the settings of src/App.config: installs what
# is missing, starts PostgreSQL and loads src/DataImport.sql into a new database, starts the FTP
# server on 127.0.0.1 with LinuxDir as its root, and makes ERPSharedPath.
# "./setup.sh reset" loads the schema anew, dropping what was saved.
set -euo pipefail
cd "$(dirname "$0")"
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" src/App.config; }
connection() { setting ConnectionString | tr ';' '\n' | sed -n "s/^$1=//p"; }

missing=""
for package in mono-complete postgresql python3-pyftpdlib xvfb xauth; do
    dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
fi

# A copy of this machine's disk can keep the socket lock of a server that no longer runs, and
# PostgreSQL won't start while the process id written in it is taken.
runuser -u postgres -- pg_isready -q || rm -f /var/run/postgresql/.s.PGSQL.*.lock
pg_ctlcluster $(pg_lsclusters -h | head -n 1 | cut -d ' ' -f 1,2) start 2>/dev/null || true
until runuser -u postgres -- pg_isready -q; do sleep 1; done
database=$(connection Database) user=$(connection Username) password=$(connection Password)
if [ "${1:-}" = reset ]; then runuser -u postgres -- dropdb --if-exists "$database"; fi
if [ -z "$(runuser -u postgres -- psql -qAt -c "SELECT 1 FROM pg_database WHERE datname = '$database'")" ]; then
    runuser -u postgres -- psql -q -c "DO \$\$ BEGIN CREATE ROLE \"$user\" LOGIN PASSWORD '$password'; EXCEPTION WHEN duplicate_object THEN NULL; END \$\$" \
        -c "GRANT pg_read_server_files, pg_write_server_files TO \"$user\""
    runuser -u postgres -- createdb -O "$user" "$database"
    PGPASSWORD=$password psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U "$user" -d "$database" -f src/DataImport.sql
fi

# The window writes ERPSharedPath + "\" + name, a file beside ERPSharedPath, which the database
# reads and writes its log beside; the FTP server makes its folders and files open to the database.
shared=$(setting ERPSharedPath) linux=$(setting LinuxDir) port=$(setting FTPPort)
mkdir -p "$shared" "$linux"
chmod 1777 "$(dirname "$shared")" "$shared" "$linux"
# Mono's file dialogs fall back to the Desktop folder when the folder they were last in is gone, and
# stop at an error box when that is missing too.
mkdir -p "$HOME/Desktop"
if ! (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
    (umask 0; setsid /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$port" -w -d "$linux" \
        -u "$(setting FTPUserName)" -P "$(setting FTPPwd)" </dev/null >"$linux.log" 2>&1 &)
    until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 1; done
fi
