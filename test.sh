#!/usr/bin/env bash
# Builds the program and its stand-ins and runs the tests under Mono, on an X display (Xvfb when
# none is set), with the stand-in web server on 127.0.0.1 as the web proxy and the stand-in
# browser engine (built beside the tests). Everything is restored and built before the server
# starts and becomes the proxy, so that the package restore reaches the real package source.
set -e
cd "$(dirname "$0")"
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a bash "$0" "$@"; fi
for project in stubs/Server/Server.vbproj tests/Tests.vbproj; do
  dotnet build "$project" -v q -nologo
done
port=${EFB_STUB_PORT:-8932}
mono stubs/Server/bin/Debug/net48/Server.exe "$port" &
server=$!
trap 'kill $server' EXIT
export http_proxy=http://127.0.0.1:$port MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit
dotnet test tests/Tests.vbproj --no-build "$@"
