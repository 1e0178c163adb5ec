#!/usr/bin/env bash
# Stand-in host for the SFTP servers the jobs use (RemoteServer 11 ConveyorSFTP: AssetCheckInFileImport;
# 12 InvoiceReportsSFTP: the report generators): Debian's openssh-server run as a private sshd on
# 127.0.0.1, SFTP only, with a local user logging in by password. Needs root (the user, sshd).
#
#   stubs/Sftp/sftp.sh --dir DIR --port PORT [--user NAME] [--password PW]   starts it (a daemon; DIR/sshd.pid)
#   stubs/Sftp/sftp.sh --dir DIR --stop (or --port PORT --stop)                stops the one of DIR
#
#   --dir       its folder: host key, config, log, and files/ the user's folders live in (GALROREN_SFTP_DIR,
#               default /var/tmp/galroren/sftp-PORT); the RemoteServer rows' RootFolder lie under DIR/files
#   --port      loopback port (GALROREN_SFTP_PORT, default 54322)
#   --user, --password
#               the login (GALROREN_SFTP_USER / GALROREN_SFTP_PASSWORD, default galrorensftp / Sftp#2024)
set -euo pipefail
DIR="${GALROREN_SFTP_DIR:-}"
PORT="${GALROREN_SFTP_PORT:-54322}"
SFTP_USER="${GALROREN_SFTP_USER:-galrorensftp}"
SFTP_PASSWORD="${GALROREN_SFTP_PASSWORD:-Sftp#2024}"
STOP=0
while [ $# -gt 0 ]; do
    case "$1" in
        --dir) DIR="$2"; shift 2 ;;
        --port) PORT="$2"; shift 2 ;;
        --user) SFTP_USER="$2"; shift 2 ;;
        --password) SFTP_PASSWORD="$2"; shift 2 ;;
        --stop) STOP=1; shift ;;
        -h|--help) sed -n '2,15p' "$0"; exit 0 ;;
        *) echo "sftp.sh: unknown option $1" >&2; exit 2 ;;
    esac
done
DIR="${DIR:-/var/tmp/galroren/sftp-$PORT}"
mkdir -p "$DIR"
DIR="$(cd "$DIR" && pwd)"
if [ -f "$DIR/sshd.pid" ] && kill -0 "$(cat "$DIR/sshd.pid")" 2>/dev/null; then
    if [ "$STOP" = 1 ]; then kill "$(cat "$DIR/sshd.pid")"; rm -f "$DIR/sshd.pid"; fi
    exit 0
fi
[ "$STOP" = 1 ] && exit 0
[ -x /usr/sbin/sshd ] || { echo "sftp.sh: /usr/sbin/sshd not found; install openssh-server" >&2; exit 1; }

id "$SFTP_USER" >/dev/null 2>&1 || useradd --system --no-create-home --home-dir /nonexistent --shell /usr/sbin/nologin "$SFTP_USER" || id "$SFTP_USER" >/dev/null
echo "$SFTP_USER:$SFTP_PASSWORD" | chpasswd
mkdir -p "$DIR/files" /run/sshd
chown "$SFTP_USER" "$DIR/files"
[ -f "$DIR/host_key" ] || ssh-keygen -q -t ed25519 -N '' -f "$DIR/host_key"
cat > "$DIR/sshd_config" <<CONF
Port $PORT
ListenAddress 127.0.0.1
HostKey $DIR/host_key
PidFile $DIR/sshd.pid
UsePAM no
PasswordAuthentication yes
KbdInteractiveAuthentication no
PubkeyAuthentication no
PermitRootLogin no
AllowUsers $SFTP_USER
StrictModes no
Subsystem sftp internal-sftp
ForceCommand internal-sftp -d $DIR/files
CONF
/usr/sbin/sshd -f "$DIR/sshd_config" -E "$DIR/sshd.log"
for _ in $(seq 50); do [ -f "$DIR/sshd.pid" ] && break; sleep 0.1; done
echo "sftp.sh: SFTP on 127.0.0.1:$PORT (user $SFTP_USER, files in $DIR/files)"
