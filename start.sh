#!/usr/bin/env bash
# Starts the program with its arguments: none for the console report, a record id, or "batch" and
# a batch id.
source "$(dirname "$0")/services.sh"
xvfb-run -a mono src/bin/Debug/net48/App.exe "$@"
