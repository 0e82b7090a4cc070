#!/usr/bin/env bash
# Stand-in for the transceiver's serial line. Usage:
#   bash stubs/rig.sh config        writes /tmp/bandmap-mono.config only
#   bash stubs/rig.sh MODEL [N]     also joins /dev/ttyUSB<N> (default 7) to a pty with socat and
#                                   runs the rig stand-in (stubs/Rig) on the other end; type a
#                                   frequency in Hz to turn its dial, M<code> to set its mode
# Mono's SerialPort cannot open a pty as it is (it sets DTR and RTS, which a pty lacks): the program
# runs with MONO_CONFIG=/tmp/bandmap-mono.config, a copy of /etc/mono/config whose MonoPosixHelper
# map sends set_signal to libc's sched_yield, which returns 0, and names each serial function (the
# last entry's library serves the functions not named).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
config=/tmp/bandmap-mono.config
entries='<dllentry dll="libc.so.6" name="set_signal" target="sched_yield"/>'
for f in open_serial set_attributes write_serial read_serial close_serial discard_buffer \
         get_bytes_in_buffer poll_serial get_signals breakprop is_baud_rate_legal setup_baud_rate; do
  entries+="<dllentry dll=\"libMonoPosixHelper.so\" name=\"$f\" target=\"$f\"/>"
done
sed -E "s#(<dllmap dll=\"MonoPosixHelper\"[^>]*)/>#\1>$entries</dllmap>#" /etc/mono/config > "$config"
[ "${1:-config}" = config ] && exit 0

model=$1
port=/dev/ttyUSB${2:-7}
line=/tmp/bandmap-rig${2:-7}
socat pty,raw,echo=0,link="$port" pty,raw,echo=0,link="$line" &
socat_pid=$!
trap 'kill $socat_pid 2>/dev/null' EXIT
for _ in $(seq 50); do [ -e "$line" ] && [ -e "$port" ] && break; sleep 0.1; done
[ -f "$here/Rig/bin/Debug/net48/Rig.exe" ] || dotnet build "$here/Rig/Rig.vbproj" >/dev/null
echo "$model on $port; start the program with MONO_CONFIG=$config"
mono "$here/Rig/bin/Debug/net48/Rig.exe" "$model" "$line"
