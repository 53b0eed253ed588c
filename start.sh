#!/usr/bin/env bash
# Starts the stand-ins of stubs/ (the SQL Server replacement and the DDNS stand-in, reached as
# the http proxy), then the program under Mono. Settings: SQL_PORT, SA_PASSWORD, DDNS_PORT,
# DDNS_USER, DDNS_PASSWORD.
set -eu
cd "$(dirname "$0")"
dotnet build src/iCart15.vbproj -nologo -v quiet
dotnet build stubs/Stubs.vbproj -nologo -v quiet
SQL_PORT=${SQL_PORT:-14330}
DDNS_PORT=${DDNS_PORT:-18080}
mono stubs/bin/Debug/net48/Stubs.exe stubs/bin/data "$SQL_PORT" "${SA_PASSWORD:-Secret1}" "$DDNS_PORT" "${DDNS_USER:-shop}" "${DDNS_PASSWORD:-pw1}" &
stubs=$!
trap 'kill $stubs' EXIT
cd src/bin/Debug/net48
MONO_IOMAP=all http_proxy=http://127.0.0.1:$DDNS_PORT mono iCart15.exe
