#!/usr/bin/env bash
# Starts the program as its users do: builds it, brings up its services (services.sh) and runs it
# with Mono (under Xvfb where there is no display).
set -e
source "$(dirname "$0")/services.sh"
cd "$ROOT/src/bin/Debug/net48"
LANG=en_GB.UTF-8 exec mono OutlookAttachment.exe
