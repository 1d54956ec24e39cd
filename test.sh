#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, and runs the tests under Mono with a HOME of their own
# (the registry of My.Computer.Registry lives in $HOME/.mono/registry there).
set -e
cd "$(dirname "$0")"
dotnet build tests/HHHB3.Tests.vbproj -nologo -v q
TEST_HOME=$(mktemp -d)
trap 'rm -rf "$TEST_HOME"' EXIT
HOME="$TEST_HOME" dotnet test tests/HHHB3.Tests.vbproj --no-build --nologo
