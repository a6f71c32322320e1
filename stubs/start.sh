#!/bin/bash
# Starts GiljabiStart as an installed copy would run: builds if needed, lays out the install
# folder /lg_swupdate (the folder on the drive root that the program's own paths assume) with
# install.sh, starts the update server stand-in and runs the program through its link of mono
# (under Xvfb when there is no display). Settings: see install.sh.
set -e
top="$(cd "$(dirname "$0")/.." && pwd)"
export windir="${windir:-/lg_swupdate/windows}"
[ -f "$top/001_GiljabiStart/src/bin/Debug/net48/GiljabiStart.exe" ] || bash "$top/build.sh"
bash "$top/stubs/install.sh" /lg_swupdate
bash "$top/stubs/server/serve.sh"

cd /lg_swupdate
export MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit MONO_MANAGED_WATCHER=1
if [ -n "$DISPLAY" ]; then exec ./GiljabiStart GiljabiStart.exe; else exec xvfb-run -a ./GiljabiStart GiljabiStart.exe; fi
