#!/usr/bin/env bash
# Builds everything and runs all tests (under Xvfb: some tests open WinForms controls). Xvfb must not
# reset when its last client leaves: Mono's WinForms connects, leaves and reconnects at once.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_CONFIG=${MONO_CONFIG:-$(stubs/nodo.sh config)}  # lets Mono's SerialPort open the stand-in's pty
dotnet build NodoGSMProg.slnx -nologo -v q >/dev/null || dotnet build NodoGSMProg.slnx -nologo -v q || exit 1
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/Tests.dll -parallel none "$@"
