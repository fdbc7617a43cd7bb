#!/usr/bin/env bash
# Installs what is missing, starts what the tests need, builds and runs the tests.
source "$(dirname "$0")/services.sh"
xvfb-run -a dotnet test tests/Tests.vbproj
