#!/usr/bin/env bash
# Stands in for the program's outside hosts: the update site (updates.example, HTTPS) and the
# error-report mail server (mail.errorreports.example, SMTP port 25). Run as root: installs nginx
# and aiosmtpd (Debian), points both host names at this machine (/etc/hosts), makes a local CA
# and a certificate for the update site that the system and Mono trust, writes the manifest
# and an installer, and starts nginx and the SMTP receiver unless they run already.
# Usage: start.sh [VERSION [MD5]]: the version the manifest publishes (default 5.4.53) and the
# MD5 it gives (default: the installer's own). Run it again to publish another manifest.
set -euo pipefail
dir=${COPERT_SERVERS:-/tmp/copert-servers}
ver=${1:-5.4.53}
site=$dir/www/copert_developing_do_not_delete_this_folder
ca=/usr/local/share/ca-certificates/copert-local-ca.crt
mkdir -p "$site" "$dir"/mail/{cur,new,tmp}

# xdg-utils: the system's opener (xdg-open), which the program hands the downloaded installer to.
pkgs="nginx-light python3-aiosmtpd openssl xdg-utils"
dpkg -s $pkgs >/dev/null 2>&1 || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $pkgs; }

grep -q " updates.example " /etc/hosts || echo "127.0.0.1 updates.example mail.errorreports.example" >>/etc/hosts

if [ ! -f "$dir/server.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=Local update CA" -keyout "$dir/ca.key" -out "$dir/ca.crt" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=updates.example" -keyout "$dir/server.key" -out "$dir/server.csr" 2>/dev/null
  openssl x509 -req -in "$dir/server.csr" -CA "$dir/ca.crt" -CAkey "$dir/ca.key" -CAcreateserial -days 3650 \
    -extfile <(echo "subjectAltName=DNS:updates.example") -out "$dir/server.crt" 2>/dev/null
fi
# update-ca-certificates adds the CA to the system store and runs cert-sync for Mono's store.
cmp -s "$dir/ca.crt" "$ca" || { cp "$dir/ca.crt" "$ca"; update-ca-certificates >/dev/null 2>&1; }

msi=$site/COPERT_v$ver.msi
[ -f "$msi" ] || head -c 2000000 /dev/urandom >"$msi"
md5=${2:-$(md5sum "$msi" | cut -c1-32 | tr a-f A-F)}
# The manifest as the developers' writer lays it out: version, date, installer address, MD5,
# then the release history (HTML).
cat >"$site/copert5.html" <<EOF
$ver
$(date +%Y.%-m.%-d.%-H.%-M.%-S)
https://updates.example/copert_developing_do_not_delete_this_folder/COPERT_v$ver.msi
$md5
<h3>Version $ver</h3>
<ul><li>Faster calculation of the cold-start emissions.</li>
<li>Fixes in the fuel balance report.</li></ul>
EOF

cat >"$dir/nginx.conf" <<EOF
pid $dir/nginx.pid;
events {}
http {
  types { text/html html; application/octet-stream msi; }
  access_log $dir/access.log;
  server {
    listen 127.0.0.1:443 ssl;
    server_name updates.example;
    ssl_certificate $dir/server.crt;
    ssl_certificate_key $dir/server.key;
    root $dir/www;
  }
}
EOF
running() { [ -f "$dir/$1.pid" ] && kill -0 "$(cat "$dir/$1.pid")" 2>/dev/null; }
running nginx || nginx -e "$dir/nginx.log" -c "$dir/nginx.conf"
running smtp || { setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox "$dir/mail" \
  >"$dir/smtp.log" 2>&1 </dev/null & echo $! >"$dir/smtp.pid"; }
echo "Update site: https://updates.example/ (version $ver, files in $site); mail kept in $dir/mail/new"
