#!/usr/bin/env bash
# Builds the plain stand-in of wininet.dll (see wininet_stub.c) as bin/libWinINetStub.so.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -Wextra -o bin/libWinINetStub.so wininet_stub.c
