#!/bin/bash
# Stand-in for the running Outlook program: a process named Outlook (a copy of the system's sleep) until it is ended
# (Ctrl+C). The program's Send Grid by Email looks for a process of that name.
RUN=${IMPRINT_RUN:-$(cd "$(dirname "$0")/../.." && pwd)/run}
mkdir -p "$RUN"
cp "$(command -v sleep)" "$RUN/Outlook"
exec "$RUN/Outlook" infinity
