#!/usr/bin/env bash
# Installs what is missing, builds, starts the database stand-in and the program: on the display,
# or under Xvfb where there is none.
source "$(dirname "${BASH_SOURCE[0]}")/common.sh"
install_missing
build
start_database
EXE="$ROOT/src/bin/Release/net48/JKRALMEBEX2OPTOffline.exe"
if [ -n "${DISPLAY:-}" ]; then mono "$EXE"; else xvfb-run -a mono "$EXE"; fi
