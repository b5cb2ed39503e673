#!/usr/bin/env bash
# Starts the local servers the program's runs and tests use, all on 127.0.0.1:
#   FTP (plain and explicit FTPS) on 2121, implicit FTPS on 9990 (vsftpd), SFTP on 2222 (openssh-server),
#   the vendor web services' stand-in on 8089.
# The test account (also a login for FTP and SFTP): user and password below, home folder $FTPSM_HOME.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
export FTPSM_USER=${FTPSM_USER:-ftpsm}
export FTPSM_PASSWORD=${FTPSM_PASSWORD:-ftpsm-pass}
export FTPSM_HOME=${FTPSM_HOME:-/srv/ftpsm}
export FTPSM_RUN=${FTPSM_RUN:-/tmp/ftpsm-servers}
mkdir -p "$FTPSM_RUN"
if ! id "$FTPSM_USER" >/dev/null 2>&1; then
  useradd -m -d "$FTPSM_HOME" -s /bin/bash "$FTPSM_USER"
fi
echo "$FTPSM_USER:$FTPSM_PASSWORD" | chpasswd
mkdir -p "$FTPSM_HOME"
chown "$FTPSM_USER:" "$FTPSM_HOME"
for part in ftp sftp vendor; do
  if [ -f "$here/$part.sh" ]; then
    bash "$here/$part.sh"
  fi
done
