#!/usr/bin/env bash
# Builds the program and runs its tests under Mono, on an X display (Xvfb when none is set).
set -e
cd "$(dirname "$0")"
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a bash "$0" "$@"; fi
export MONO_IOMAP=all
dotnet test tests/Tests.vbproj "$@"
