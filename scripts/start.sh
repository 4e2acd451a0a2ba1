#!/usr/bin/env bash
# Starts one program the README's way: "installer" (DatabaseInstaller.exe) or "configurator"
# (DatabaseConfigurator.exe), from the output folder bin/, under Mono, with the stand-ins running.
set -eo pipefail
source "$(dirname "$0")/env.sh"
case "$1" in
    installer) program=DatabaseInstaller.exe ;;
    configurator) program=DatabaseConfigurator.exe ;;
    *) echo "usage: bash scripts/start.sh installer|configurator" >&2; exit 2 ;;
esac
[ -f "$ROOT/bin/$program" ] || build
start_standins
cd "$ROOT/bin"
exec mono "$program"
