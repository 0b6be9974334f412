# Sourced by start.sh and tests/run.sh from the repository's top folder, with $port set: builds the
# SQL Server stand-in, starts it on 127.0.0.1:$port with the scripts given as arguments, waits until
# it listens and stops it when the caller ends.
dotnet build stubs/SqlServerStandIn -nologo -v q -clp:ErrorsOnly
dotnet stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll "$port" "$@" &
standin=$!
trap 'kill $standin' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do kill -0 $standin; sleep 0.2; done
