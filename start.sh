#!/usr/bin/env bash
# Starts the EFB Document Manager under Mono, as the host program does: with no arguments, or
# with the airport's ID [NAME [FIR [URL...]]].
set -e
cd "$(dirname "$0")"
dotnet build src/WindowsApplication1.vbproj -v q -nologo >/dev/null
MONO_IOMAP=all exec mono src/bin/Debug/net48/WindowsApplication1.exe "$@"
