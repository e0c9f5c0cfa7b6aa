#!/usr/bin/env bash
# Starts the EFB Document Manager under Mono, as the host program does: with no arguments, or
# with the airport's ID [NAME [FIR [URL...]]]. The host program's install and the outside web
# servers are stand-ins (stubs/): the storage root is run/ beside this script, and the program
# reaches the web through the stand-in server on 127.0.0.1, its pages through the stand-in
# browser engine (copied beside the program).
set -e
cd "$(dirname "$0")"
for project in src/WindowsApplication1.vbproj stubs/Server/Server.vbproj stubs/Engine/Engine.vbproj; do
  dotnet build "$project" -v q -nologo
done
cp stubs/Engine/bin/Debug/net48/mono-webkit.dll src/bin/Debug/net48/
mkdir -p run
mono stubs/Server/bin/Debug/net48/Server.exe install "$PWD/run/"
port=${EFB_STUB_PORT:-8931}
mono stubs/Server/bin/Debug/net48/Server.exe "$port" &
server=$!
trap 'kill $server' EXIT
export http_proxy=http://127.0.0.1:$port MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit
mono src/bin/Debug/net48/WindowsApplication1.exe "$@"
