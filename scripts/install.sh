#!/bin/bash
# Installs what the build, the tests and the stand-ins need; does nothing that is already there.
set -e
cd "$(dirname "$0")/.."
need=""
for p in mono-complete xvfb openbox cups printer-driver-cups-pdf; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
if [ ! -d stubs/azurite/node_modules ]; then
  (cd stubs/azurite && npm ci --no-audit --no-fund --silent)
fi
