#!/usr/bin/env bash
# Builds src/, stubs/ and tests/, starts the program (./start.sh) and runs the tests against it.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
dotnet build "$top/tests" -v q -nologo
"$top/start.sh"
dotnet test "$top/tests" --no-build -nologo
