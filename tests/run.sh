#!/usr/bin/env bash
# The project's test command (run it on a display, as the README does).
# Builds the kernel32 stand-in and both programs, then runs the tests under Mono with the
# stand-in preloaded and a scratch HOME and TEMP, so the saved settings of a run never touch the
# user's.
set -euo pipefail
cd "$(dirname "$0")/.."
gcc -shared -fPIC -O2 -o stubs/libkernel32_profile.so stubs/kernel32_profile.c
dotnet build DalnoLio.slnx
home=$(mktemp -d)
chmod a+rx "$home"   # TEMP holds the scratch folders, which a test's run as nobody must reach
trap 'rm -rf "$home"' EXIT
LD_PRELOAD="$PWD/stubs/libkernel32_profile.so" HOME="$home" TEMP="$home" dotnet test DalnoLio.slnx --no-build
