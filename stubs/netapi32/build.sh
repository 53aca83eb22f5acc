#!/bin/bash
# Builds the netapi32/mpr stand-in (netapi32.c) into OUT (default: the repo's bin/, beside the product's assemblies).
set -e
cd "$(dirname "$0")"
OUT=${1:-../../bin}
PKGS="gcc libc6-dev libldap-dev"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get install -y --no-install-recommends $PKGS || { apt-get update && apt-get install -y --no-install-recommends $PKGS; }
fi
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -Wall -o "$OUT/libnetapi32.so" netapi32.c -lldap
ln -sf libnetapi32.so "$OUT/libmpr.so"
