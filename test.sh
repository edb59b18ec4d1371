#!/usr/bin/env bash
# Builds everything and runs all tests (under Xvfb: some tests open WinForms controls).
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_CONFIG=${MONO_CONFIG:-$(stubs/nodo.sh config)}  # lets Mono's SerialPort open the stand-in's pty
dotnet build NodoGSMProg.slnx -nologo -v q >/dev/null || dotnet build NodoGSMProg.slnx -nologo -v q || exit 1
xvfb-run -a mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/Tests.dll -parallel none "$@"
