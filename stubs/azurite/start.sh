#!/usr/bin/env bash
# Stand-in for Azure blob storage: starts Azurite's blob service on 127.0.0.1:10000 in the background.
# Usage: start.sh <data folder> [pid file]   (pid file defaults to <data folder>/azurite-blob.pid; log beside it)
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
data="${1:?usage: start.sh <data folder> [pid file]}"
if (exec 3<>/dev/tcp/127.0.0.1/10000) 2>/dev/null; then echo "port 10000 is already in use" >&2; exit 1; fi
mkdir -p "$data"
data="$(cd "$data" && pwd)"
pidfile="${2:-$data/azurite-blob.pid}"
[ -x "$here/node_modules/.bin/azurite-blob" ] || (cd "$here" && npm ci --no-audit --no-fund >/dev/null)
"$here/node_modules/.bin/azurite-blob" --blobHost 127.0.0.1 --blobPort 10000 --location "$data" \
    --loose --skipApiVersionCheck --silent >"$data/azurite-blob.log" 2>&1 &
echo $! >"$pidfile"
for _ in $(seq 1 100); do
    if (exec 3<>/dev/tcp/127.0.0.1/10000) 2>/dev/null; then exit 0; fi
    kill -0 "$(cat "$pidfile")" 2>/dev/null || { cat "$data/azurite-blob.log" >&2; exit 1; }
    sleep 0.2
done
echo "azurite-blob did not answer on 127.0.0.1:10000" >&2
exit 1
