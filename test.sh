#!/usr/bin/env bash
# Builds everything and runs the tests; the HTTP tests start the site themselves (start.sh).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build ESWeb.sln -nologo -v q
dotnet test tests/ESWeb.Tests --no-build -nologo
