#!/usr/bin/env bash
# Starts MariaDB when it is not running, makes the databases and the login of src/Config.xml, loads
# src/Schema.sql, then builds the SQL Server stand-in (stubs/SqlServer) and starts it on port 1433.
set -e
cd "$(dirname "$0")/.."
mariadb-admin ping >/dev/null 2>&1 || service mariadb start
mariadb <<SQL
CREATE DATABASE IF NOT EXISTS Robot;
CREATE DATABASE IF NOT EXISTS Reject;
CREATE USER IF NOT EXISTS 'jalvedor'@'localhost' IDENTIFIED BY 'jalve-dor';
GRANT ALL ON Robot.* TO 'jalvedor'@'localhost';
GRANT ALL ON Reject.* TO 'jalvedor'@'localhost';
SQL
mariadb < src/Schema.sql
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    dotnet build stubs/SqlServer -c Release -o stubs/SqlServer/bin/out -v q -nologo
    nohup dotnet stubs/SqlServer/bin/out/SqlServer.dll >/tmp/sqlserver-stand-in.log 2>&1 &
    for i in $(seq 60); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && exit 0; sleep 1; done
    echo "the SQL Server stand-in did not start" >&2; exit 1
fi
