#!/usr/bin/env bash
# Builds the plain stand-in of the native Helios renderer (see helios_stub.c) as bin/libHeliosStub.so.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -Wextra -o bin/libHeliosStub.so helios_stub.c -ldl -lm
