#!/usr/bin/env bash
# Starts Nodo GSM Prog with the GSM node stand-in (stubs/nodo.sh) on COM7, on $DISPLAY or else under Xvfb.
#   ./start.sh [ID=1] [Modelo=GSM] [DefROM=1.00]
set -u
cd "$(dirname "$0")"
root=$PWD
dotnet build 005_NodoGSMProg/src/NodoGSMProg.vbproj -nologo -v q >/dev/null || exit 1
cd 005_NodoGSMProg/src/bin/Debug/net48
eval "$("$root/stubs/nodo.sh" start "${1:-1}" 7 "${@:2}")" || exit 1
trap '"$root/stubs/nodo.sh" stop 7' EXIT
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then mono NodoGSMProg.exe; else xvfb-run -a -s "-screen 0 1280x900x24 -noreset" mono NodoGSMProg.exe; fi
