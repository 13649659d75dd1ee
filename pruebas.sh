#!/usr/bin/env bash
# Prepares the database (iniciar.sh bd), builds the service and its NUnit tests and runs them.
# The exit code is the number of failed tests.
set -e
cd "$(dirname "$0")"
bash iniciar.sh bd
dotnet build tests/Pruebas.vbproj -nologo -v q
paquetes=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')
set +e
mono "$paquetes/nunit.consolerunner/3.22.0/tools/nunit3-console.exe" tests/bin/Pruebas.dll --inprocess --result=tests/bin/TestResult.xml
