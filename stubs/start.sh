#!/usr/bin/env bash
# Builds the SQL Server stand-in and starts it in the background with the parts' setup.sql
# files; does nothing while one is already listening on 1433. Its log: /tmp/sqlserver.log.
set -e
cd "$(dirname "$0")/.."
listening() { (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; }
if ! listening; then
  dotnet build -v q stubs/SqlServer/SqlServer.csproj >/dev/null
  shopt -s nullglob
  nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll */setup.sql > /tmp/sqlserver.log 2>&1 &
  for i in $(seq 100); do listening && break; sleep 0.2; done
fi
listening
