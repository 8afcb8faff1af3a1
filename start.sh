#!/usr/bin/env bash
# Starts the program on the current display with what it needs from stubs/: PostgreSQL and the
# SQL Server stand-in (the ERP databases are created on first use).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build src/JKImportTowarow.vbproj -nologo -v q
stubs/SqlServer/servers.sh start
exec mono src/bin/Debug/net48/JKImportTowarow.exe "$@"
