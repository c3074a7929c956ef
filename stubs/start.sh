#!/usr/bin/env bash
# The README's start command: builds the program, starts the device stand-in on /dev/ttyUSB0 (cards from
# $DEVICE) and the FTP server stand-in, points the program's port and FTP server settings at them, runs it.
set -e
cd "$(dirname "$0")/.."
dotnet build src -nologo -v q > /dev/null
source stubs/standins.sh > /dev/null
socat pty,raw,echo=0,link=/dev/ttyUSB0 "EXEC:mono $DH8TWIN_DEVICE ${DEVICE:-0.12 1=TDB/01.20 2=FTDB/01.23 3=FTDB/01.21}" &
DEVICE_PID=$!
trap 'kill $FTP_PID $DEVICE_PID 2> /dev/null' EXIT
python3 - <<'PY'
import os, re
path = os.path.expanduser("~/.mono/registry/CurrentUser/software/dh8twin/values.xml")
os.makedirs(os.path.dirname(path), exist_ok=True)
text = open(path).read() if os.path.exists(path) else "<values>\n</values>\n"
for name, value in (("comport", "/dev/ttyUSB0"), ("ftpserver", "127.0.0.1:%s/" % os.environ["DH8TWIN_FTP_PORT"])):
    text = re.sub(r'<value name="%s"[^<]*</value>\n?' % name, "", text)
    text = text.replace("</values>", '<value name="%s" type="string">%s</value>\n</values>' % (name, value))
open(path, "w").write(text)
PY
echo "FTP server stand-in: 127.0.0.1:$DH8TWIN_FTP_PORT, folder $DH8TWIN_FTP_DIR"
LD_PRELOAD=$PRELOAD mono src/bin/Debug/net48/DH8Twin.exe
