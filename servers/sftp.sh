#!/usr/bin/env bash
# SFTP server for runs and tests: Debian's OpenSSH sshd on 127.0.0.1:2222 with its own configuration and host key
# (made here), password login for $FTPSM_USER only, internal-sftp subsystem. Started by servers/start.sh, which
# exports FTPSM_USER and FTPSM_RUN. Runs in the background; a second call leaves a running server as it is.
set -eu
run=${FTPSM_RUN:-/tmp/ftpsm-servers}/sftp
port=${FTPSM_SFTP_PORT:-2222}
mkdir -p "$run" /run/sshd
chmod 700 "$run"
if [ -f "$run/sshd.pid" ] && kill -0 "$(cat "$run/sshd.pid")" 2>/dev/null; then
  exit 0
fi
[ -f "$run/host_ed25519" ] || ssh-keygen -q -t ed25519 -N '' -f "$run/host_ed25519"
cat > "$run/sshd_config" <<EOF
ListenAddress 127.0.0.1:$port
HostKey $run/host_ed25519
PidFile $run/sshd.pid
UsePAM no
PasswordAuthentication yes
KbdInteractiveAuthentication no
PubkeyAuthentication no
PermitRootLogin no
AllowUsers ${FTPSM_USER:-ftpsm}
MaxStartups 100
MaxSessions 20
UseDNS no
Subsystem sftp internal-sftp
ForceCommand internal-sftp
EOF
/usr/sbin/sshd -t -f "$run/sshd_config"
/usr/sbin/sshd -f "$run/sshd_config" -E "$run/sshd.log"
for _ in $(seq 50); do
  [ -f "$run/sshd.pid" ] && break
  sleep 0.1
done
echo "sftp: sshd on 127.0.0.1:$port (log $run/sshd.log)"
