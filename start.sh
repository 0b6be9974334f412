#!/bin/bash
# Starts the program against the SQL Server stand-in (stubs/), loaded with the schema and the sample
# invoice 42, as the larger invoicing program would start it. PORT (default 14330) is the stand-in's
# port on 127.0.0.1.
set -eu
cd "$(dirname "$0")"
port=${PORT:-14330}
. stubs/SqlServerStandIn/start.sh db/schema.sql stubs/sample.sql
dotnet build src -nologo -v q -clp:ErrorsOnly
P="|Data Source=127.0.0.1,$port;Initial Catalog=WFP;User ID=sa;Password=sa|wfp.ini|1|1|42|0|"
mono src/bin/Debug/net48/WFP32XRechnungExport.exe $P
