#!/bin/bash
# Builds everything, starts the SQL Server stand-in on a free port with the schema and the tests'
# data, then runs the tests under Xvfb in a process started like the program, with the parameter
# string as its arguments. Ends with the line "N passed, N failed".
set -eu
cd "$(dirname "$0")/.."
port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
. stubs/SqlServerStandIn/start.sh db/schema.sql tests/data.sql
dotnet build tests/WFP32XRechnungExport.Tests -nologo -v q -clp:ErrorsOnly
P="|Data Source=127.0.0.1,$port;Initial Catalog=WFP;User ID=sa;Password=sa|wfp.ini|1|1|7|0|"
xvfb-run -a mono tests/WFP32XRechnungExport.Tests/bin/Debug/net48/WFP32XRechnungExport.Tests.exe $P
