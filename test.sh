#!/usr/bin/env bash
# Builds every project of Prototype.slnx and runs all tests; the book site's tests run against
# the site that site/site.sh serves for them.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Prototype.slnx -nologo
site/site.sh start
trap 'site/site.sh stop' EXIT
dotnet test Prototype.slnx --no-build -nologo
