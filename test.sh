#!/bin/bash
# Builds the site and its stand-ins, starts it (start.sh) and runs the tests in tests/ against it.
set -e
cd "$(dirname "$0")"
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
dotnet build src/iEventAttendance.vbproj -nologo -v q
./start.sh
dotnet test tests -nologo
