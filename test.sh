#!/usr/bin/env bash
# Builds every part and runs all tests under Mono. The hallticket tests read PostgreSQL through the
# SQL Server stand-in, which stubs/sqlserver/start.sh starts (it does nothing where both run).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build all.slnx -nologo -v q
bash stubs/sqlserver/start.sh
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
# -noappdomain: Mono cannot release the stand-in's COM-wrapped connection point while an app
# domain unloads.
mono "$runner" 001_vbSendMail/tests/bin/Debug/net48/vbSendMail.Tests.dll -noappdomain
# -noshadow: hallclass loads fl.jpg and flogo.png from the folder of hallticket.dll. The large
# nursery keeps collections out of the run: SqlClient's pool takes back a connection left open only
# once it is collected, so the connection test sees every one that a ticket leaves open.
MONO_GC_PARAMS=nursery-size=512m mono "$runner" 002_hallticket/tests/bin/Debug/net48/hallticket.Tests.dll -noshadow
