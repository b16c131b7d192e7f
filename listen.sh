#!/usr/bin/env bash
# Starts the UDP listener program (UDPListener.vb): prints each datagram received on UDP port 11000.
set -e
cd "$(dirname "$0")"
bash scripts/install.sh
dotnet build listener/UDPListener.vbproj -v q -nologo
exec mono listener/bin/Debug/net48/UDPListener.exe
