#!/usr/bin/env bash
# Starts the program as its users start it: bash start.sh <user id> <acl id>
# Starts PostgreSQL and the SQL Server stand-in when they are not running (the database is created from
# 001_SEPABeitragNG/db/ when it is missing), builds the program when its sources changed, and runs
# SEPABeitragNG.exe "<connection string>" <user id> <acl id> under Mono (under Xvfb when there is no display).
# Other arguments are passed on as they are, e.g. bash start.sh EXPORT_UMSETZUNG.
set -euo pipefail
cd "$(dirname "$0")"

if [ $# -lt 1 ]; then
  echo "usage: bash start.sh <user id> <acl id>   (or: EXPORT_UMSETZUNG | EXPORT_ADR <selection>)" >&2
  exit 2
fi

CONNSTR="${CONNSTR:-Data Source=127.0.0.1,1433;Initial Catalog=SEPABeitragNG;User ID=sa;Password=sa}"
EXE=001_SEPABeitragNG/src/bin/Debug/SEPABeitragNG.exe

bash stubs/SqlServer/start.sh

if [ ! -f "$EXE" ] || [ -n "$(find 0*/src stubs -newer "$EXE" \( -name '*.vb' -o -name '*.cs' -o -name '*.*proj' -o -name '*.resx' -o -name '*.repx' \) -not -path '*/obj/*' -not -path '*/bin/*' -print -quit)" ]; then
  dotnet build 001_SEPABeitragNG/src/SEPABeitragNG.vbproj -nologo -v q
fi

# The folders the sample options (090_demo_data.sql) name for the exports.
mkdir -p /tmp/SEPABeitragNG/{export,sicherung,pdf,fibu,xrech,outbox}
# Where the Outlook stand-in (stubs/Outlook) puts the mails it sends, as .eml files.
export OUTLOOK_OUTBOX="${OUTLOOK_OUTBOX:-/tmp/SEPABeitragNG/outbox}"

export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$EXE" "$CONNSTR" "$@"
else
  exec xvfb-run -a -s "-screen 0 1600x1000x24" mono "$EXE" "$CONNSTR" "$@"
fi
