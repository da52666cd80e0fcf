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
# The printer: a CUPS-PDF queue named PDF, so that printed labels end as PDF files (needs root).
if [ "$(id -u)" = 0 ] && command -v lpadmin >/dev/null; then
  lpstat -r 2>/dev/null | grep -q "is running" || cupsd
  for i in $(seq 20); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
  lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
  lpadmin -d PDF
fi
