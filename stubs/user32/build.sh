#!/bin/bash
# Builds the user32 stand-in (user32.c) into OUT (default: the repo's bin/, beside the product's assemblies).
set -e
cd "$(dirname "$0")"
OUT=${1:-../../bin}
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -Wall -o "$OUT/libuser32.so" user32.c
