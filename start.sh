#!/usr/bin/env bash
# Starts the program with the stand-ins it needs: builds everything, builds and starts the database
# (database/setup.sh), the SQL Server, security web service, conveyor web service and scheduler stand-ins,
# the SMTP sink, blob storage (azurite) and the SFTP server (stubs/Sftp) on loopback, the label printer (CUPS) and the desktop's opener and
# capture apps (stubs/Desktop), points the app instance at them, then runs the program (under Xvfb where
# there is no display).
set -euo pipefail
cd "$(dirname "$0")"
PGPORT="${GALROREN_PGPORT:-54320}" SQLPORT="${GALROREN_SQLPORT:-14330}" SECPORT="${GALROREN_SECURITY_PORT:-54380}" CONVPORT="${GALROREN_CONVEYOR_PORT:-54390}"
SFTPPORT="${GALROREN_SFTP_PORT:-54322}" SMTPPORT="${GALROREN_SMTP_PORT:-54325}" BLOBPORT="${GALROREN_BLOB_PORT:-10000}"
dotnet build GALROREN.slnx -nologo -v q >/dev/null
bash stubs/Desktop/printer.sh || echo "no label printer (CUPS): printing will fail" >&2
database/setup.sh --port "$PGPORT" --security-port "$SECPORT" --conveyor-port "$CONVPORT" --sftp-port "$SFTPPORT" \
  --blob-url "http://127.0.0.1:$BLOBPORT/devstoreaccount1"
stubs/Sftp/sftp.sh --port "$SFTPPORT" || echo "start.sh: no SFTP server (stubs/Sftp/sftp.sh needs root)" >&2
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe --port "$SQLPORT" --pg-port "$PGPORT" & sql=$!
mono stubs/SecurityWebService/bin/Debug/net48/SecurityWebService.exe --port "$SECPORT" --pg-port "$PGPORT" & sec=$!
mono stubs/ConveyorWebService/bin/Debug/net48/ConveyorWebService.exe --port "$CONVPORT" --pg-port "$PGPORT" & conv=$!
# the SMTP sink (Debian's python3-aiosmtpd) the e-mail servers point at: each mail is printed here
/usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$SMTPPORT" & smtp=$!
# blob storage (npm's azurite) for the files the screens and jobs keep
azurite-blob --blobHost 127.0.0.1 --blobPort "$BLOBPORT" --location "/var/tmp/galroren/blob-$BLOBPORT" --silent --skipApiVersionCheck & blob=$!
# the desktop's opener and capture apps (stubs/Desktop) are found on the PATH
export PATH="$PWD/stubs/Desktop/bin/Debug/net48/path:$PATH"
export LANG=en_GB.UTF-8 MONO_IOMAP=all GALROREN_DBSERVER="127.0.0.1,$SQLPORT" GALROREN_SECURITYWEBSERVICEURL="http://127.0.0.1:$SECPORT/"
mono stubs/Scheduler/bin/Debug/net48/Scheduler.exe & sch=$!
trap 'kill $sql $sec $conv $sch $smtp $blob 2>/dev/null; stubs/Sftp/sftp.sh --port $SFTPPORT --stop 2>/dev/null' EXIT
if [ -n "${DISPLAY:-}" ]; then x=""; else x="xvfb-run -a -s '-screen 0 1600x1000x24'"; fi
eval $x mono 004_GALRORENMainScreens/src/bin/Debug/net48/GALROREN.Main.Screens.exe
