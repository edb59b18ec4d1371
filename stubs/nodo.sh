#!/usr/bin/env bash
# Starts and stops the GSM node stand-in (stubs/NodoGSM) on the far end of a socat pty pair.
#   eval "$(stubs/nodo.sh start [ID=1] [N=7] [Modelo=GSM] [DefROM=1.00])"
#   stubs/nodo.sh stop [N=7]
#   export MONO_CONFIG=$(stubs/nodo.sh config)
# start makes ./COM<N> in the working directory (and, as root, /dev/ttyUSB<N>) for the program's end
# and prints `export MONO_CONFIG=<file>`: Mono's SerialPort can only open a pty with that config
# (it sets DTR on open; and a pty keeps no parity, so setting the line while Parity is not None fails:
# the config skips setting line attributes, which a pty does not use), so the program and the tests
# run with it; config only writes and prints it.
set -u
here=$(cd "$(dirname "$0")" && pwd)
n=${3:-7}; [ "${1:-}" = stop ] && n=${2:-7}
d=/tmp/nodo$n cfg=/tmp/nodo-mono.config
config() {
  sed -e '/<dllmap dll="MonoPosixHelper"/{i\	<dllmap dll="MonoPosixHelper" os="!windows"><dllentry dll="libc.so.6" name="set_signal" target="sched_yield"/><dllentry dll="libc.so.6" name="set_attributes" target="getpid"/></dllmap>' \
      -e 's|target="[^"]*"|target="/usr/lib/libMonoPosixHelper.so"|}' /etc/mono/config >"$cfg"
}
stop() {
  [ -d "$d" ] || return 0
  kill $(cat "$d"/*.pid) 2>/dev/null
  # socat removes its links when it ends: wait for it, or it may remove those of the next start.
  for p in $(cat "$d"/*.pid); do for _ in $(seq 50); do grep -qs '^State:.[^Z]' /proc/$p/status || break; sleep 0.05; done; done
  rm -f "$(cat "$d/dir")/COM$n"; [ -L /dev/ttyUSB$n ] && rm -f /dev/ttyUSB$n
  rm -rf "$d"
}
case "${1:-}" in
start)
  stop; mkdir -p "$d"; pwd >"$d/dir"
  socat pty,raw,echo=0,link="$PWD/COM$n" pty,raw,echo=0,link="$d/nodo" </dev/null >/dev/null 2>&1 &
  echo $! >"$d/socat.pid"
  for _ in $(seq 50); do [ -e "$d/nodo" ] && [ -e "COM$n" ] && break; sleep 0.1; done
  [ "$(id -u)" = 0 ] && ln -sfn "$(readlink "COM$n")" /dev/ttyUSB$n
  config
  exe=$here/NodoGSM/bin/Debug/net48/NodoGSM.exe
  [ -f "$exe" ] || dotnet build "$here/NodoGSM/NodoGSM.vbproj" -nologo -v q >&2
  MONO_CONFIG=$cfg mono "$exe" "$d/nodo" "${2:-1}" "${@:4}" </dev/null >"$d/log" 2>&1 &
  echo $! >"$d/nodo.pid"
  for _ in $(seq 100); do grep -qs NodoGSM: "$d/log" && break; sleep 0.1; done
  grep -qs NodoGSM: "$d/log" || { cat "$d/log" >&2; stop; exit 1; }
  echo "export MONO_CONFIG=$cfg" ;;
stop) stop ;;
config) config; echo "$cfg" ;;
*) echo "uso: $0 start [ID] [N] [Modelo] [DefROM] | stop [N] | config" >&2; exit 2 ;;
esac
