#!/usr/bin/env bash
# Local FTP server for the program's runs and tests (Debian's vsftpd), called by servers/start.sh, which exports
# FTPSM_USER, FTPSM_HOME and FTPSM_RUN. Listens on 127.0.0.1 only:
#   2121  plain FTP and explicit FTPS (AUTH TLS), passive ports 40000-40049
#   9990  implicit FTPS, passive ports 40050-40099
# The user is kept in its home folder (chroot), so "/" is $FTPSM_HOME. A self-signed certificate for 127.0.0.1 is made
# at start and trusted on this machine, in the system's store and in Mono's (the program verifies the server's
# certificate), so TLS connects to 127.0.0.1; a name the certificate does not carry, such as localhost, is refused.
# A second start leaves running listeners alone.
set -eu
run=${FTPSM_RUN:-/tmp/ftpsm-servers}
mkdir -p "$run" /var/run/vsftpd/empty
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if [ ! -s "$run/ftp.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=127.0.0.1 \
    -keyout "$run/ftp.key" -out "$run/ftp.pem" 2>/dev/null
fi
trusted=/usr/local/share/ca-certificates/ftpsm-ftp.crt
if ! cmp -s "$run/ftp.pem" "$trusted"; then
  mkdir -p "$(dirname "$trusted")"
  cp "$run/ftp.pem" "$trusted"
  update-ca-certificates >/dev/null
  cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
fi
for spec in 2121:NO:40000:40049 9990:YES:40050:40099; do
  IFS=: read -r port implicit pmin pmax <<<"$spec"
  if listening "$port"; then continue; fi
  cat >"$run/vsftpd-$port.conf" <<EOF
listen=YES
listen_ipv6=NO
listen_address=127.0.0.1
listen_port=$port
background=YES
anonymous_enable=NO
local_enable=YES
write_enable=YES
local_umask=022
chroot_local_user=YES
allow_writeable_chroot=YES
use_localtime=YES
utf8_filesystem=YES
pasv_enable=YES
pasv_address=127.0.0.1
pasv_min_port=$pmin
pasv_max_port=$pmax
connect_from_port_20=NO
isolate=NO
isolate_network=NO
seccomp_sandbox=NO
secure_chroot_dir=/var/run/vsftpd/empty
pam_service_name=vsftpd
xferlog_enable=YES
xferlog_file=$run/vsftpd-$port.xferlog
ssl_enable=YES
implicit_ssl=$implicit
force_local_logins_ssl=NO
force_local_data_ssl=NO
require_ssl_reuse=NO
strict_ssl_read_eof=NO
ssl_ciphers=HIGH
rsa_cert_file=$run/ftp.pem
rsa_private_key_file=$run/ftp.key
EOF
  vsftpd "$run/vsftpd-$port.conf"
done
for port in 2121 9990; do
  for _ in $(seq 50); do listening "$port" && break; sleep 0.1; done
  listening "$port" || { echo "ftp.sh: vsftpd did not start on $port" >&2; exit 1; }
done
