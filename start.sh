#!/usr/bin/env bash
# Builds USBVirusKiller and starts it under Mono with the stand-ins from stubs/.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
dotnet build "$root/src/USBVirusKiller.vbproj" -nologo -v q
# Stand-in for Windows' system folder: Mono resolves the code's C:\Windows\System32 to this relative folder.
mkdir -p "$root/stubs/windows/C:/Windows/System32"
cd "$root/stubs/windows"
# Stand-in for the update server.
python3 -m http.server --bind 127.0.0.1 18080 --directory "$root/stubs/appsinfo" >/dev/null 2>&1 &
server=$!
trap 'kill $server' EXIT
export USBVIRUSKILLER_APPINFO_LINK=http://127.0.0.1:18080/applications/appsinfo.json
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then display=(); else display=(xvfb-run -a); fi
"${display[@]}" mono "$root/src/bin/Debug/net48/USBVirusKiller.exe" || true
