# Sourced by .ci/run and stubs/start.sh: builds and starts the stand-ins, and sets the environment that
# Mono needs here. Stand-ins: ptymodem.c (preload library: modem lines of
# a pseudo-terminal), user32.c (libuser32.so: moving the window), fonts.conf (the form's font),
# DH8TwinDevice (the base unit with its cards), and Debian's pyftpdlib as the FTP server.
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
run=$(mktemp -d)
gcc -shared -fPIC -o "$run/ptymodem.so" "$stubs/ptymodem.c" -ldl
gcc -shared -fPIC -o "$run/libuser32.so" "$stubs/user32.c" -lX11
dotnet build "$stubs/DH8TwinDevice" -o "$run/device" -nologo -v q
if ! locale -a | grep -q '^en_US.windows1252$'; then
  zcat /usr/share/i18n/charmaps/CP1252.gz | sed 's/^<code_set_name> CP1252/<code_set_name> windows-1252/' > "$run/cp1252"
  localedef -f "$run/cp1252" -i en_US en_US.WINDOWS-1252 || true
fi
export PRELOAD="$run/ptymodem.so" MONO_IOMAP=all LC_ALL=en_US.WINDOWS-1252
export LD_LIBRARY_PATH="$run${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" FONTCONFIG_FILE="$stubs/fonts.conf"
export DH8TWIN_DTR="$run/dtr" DH8TWIN_DEVICE="$run/device/DH8TwinDevice.exe"
export DH8TWIN_FTP_DIR="$run/ftp" DH8TWIN_FTP_PORT=${DH8TWIN_FTP_PORT:-2121}
mkdir -p "$DH8TWIN_FTP_DIR/software kopfstationen/firmware dh8twin"
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$DH8TWIN_FTP_PORT" -w -d "$DH8TWIN_FTP_DIR" \
  -u www.firmware-host.example -P FTP_PASSWORD > "$run/ftp.log" 2>&1 &
FTP_PID=$!
