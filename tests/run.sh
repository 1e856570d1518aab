#!/usr/bin/env bash
# Builds and runs the tests under Mono and Xvfb, in a working folder and home of their own.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/USBVirusKiller.Tests.vbproj" -nologo -v q
# xunit runs from the test assembly's folder, so a copy of it is the working folder.
work=$(mktemp -d)
cp -r "$here/bin/Debug/net48/." "$work"
mkdir -p "$work/home" "$work/C:/Windows/System32"
cd "$work"
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
HOME="$work/home" XDG_CONFIG_HOME="$work/home/.config" MONO_IOMAP=all USBVIRUSKILLER_APPINFO_LINK=http://127.0.0.1:1/appsinfo.json \
  timeout 900 xvfb-run -a mono "$runner" "$work/USBVirusKiller.Tests.dll" -noappdomain -parallel none -verbose "$@"
