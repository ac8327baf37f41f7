#!/usr/bin/env bash
# The start command: builds everything, starts the stand-in data service on the address that
# example/App.config names, runs the example host under Mono (inside xvfb-run when there is no
# DISPLAY) and stops the service when the example closes. Standard input goes to the control's DataIn.
set -eu
cd "$(dirname "$0")/.."
dotnet build prjWarrantMultiPage.sln -nologo -v q
url=$(grep -o 'http://127\.0\.0\.1:[0-9]*/' example/App.config | head -n 1)
port=${url##*:}; port=${port%/}
mono stubs/WarrantService/bin/Debug/net48/WarrantService.exe "$url" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
for _ in $(seq 50); do (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
if [ -n "${DISPLAY:-}" ]; then
  mono example/bin/Debug/net48/Example.exe
else
  xvfb-run -a -s "-screen 0 1280x1024x24" mono example/bin/Debug/net48/Example.exe
fi
