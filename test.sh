#!/usr/bin/env bash
# Builds and runs all tests on an Xvfb screen, under Mono, with the settings that the start uses.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=en_GB.UTF-8
rm -rf tests/TestResults
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests --logger "trx;LogFileName=results.trx" "$@"
