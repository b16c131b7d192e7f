#!/usr/bin/env bash
# Starts ZenveVan: installs what is missing, brings MariaDB up, builds and runs the program with Mono.
set -e
cd "$(dirname "$0")"
bash scripts/install.sh
bash scripts/db.sh
dotnet build src/ZenveVan.vbproj -v q -nologo
cd src/bin/Debug/net48
# Serv.Logging writes only into an existing C:\Dalnovio\Logs\ (the Windows install step makes it). Here that name
# is a folder beside the exe; MONO_IOMAP makes file opens also check C:/Dalnovio/Logs, so both are made.
mkdir -p 'C:\Dalnovio\Logs\' C:/Dalnovio/Logs
# The program reads numbers and dates as its Brazilian users write them.
run=(env MONO_IOMAP=all LANG=pt_BR.UTF-8 mono ZenveVan.exe "$@")
if [ -z "$DISPLAY" ]; then run=(xvfb-run -a "${run[@]}"); fi
exec "${run[@]}"
