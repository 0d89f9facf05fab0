#!/usr/bin/env bash
# Builds the example and runs it under Mono on Xvfb.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build example/example.vbproj -c Debug -v q -nologo
xvfb-run -a mono bin/Debug/example.exe
