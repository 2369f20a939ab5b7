#!/usr/bin/env bash
# The start, as an installer and Outlook would do it: builds the stand-in host, places the user
# guide in CommonData, points the activation address at the stand-in activation server on this
# machine, starts that server and then the stand-in Outlook with the add-in on a mailbox file.
# Usage: stubs/start.sh [mailbox.xml]    (under xvfb-run -a where there is no desktop)
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
PORT=${ACTIVATION_PORT:-8765}
dotnet build stubs/OutlookHost -v q -nologo >/dev/null
dotnet build stubs/ActivationServer -v q -nologo >/dev/null
COMMON="/usr/share/PrideTor/Category Manager"   # CommonApplicationData under Mono
mkdir -p "$COMMON"
cp "src/Docs/Category-Manager Documentation (en).pdf" "$COMMON/"
# Sets [Default] ActivationServer in CommonData settings.ini, keeping the file's encoding.
python3 - "$COMMON/settings.ini" "http://127.0.0.1:$PORT/api/" <<'PY'
import os, sys, re
path, url = sys.argv[1], sys.argv[2]
raw = open(path, "rb").read() if os.path.exists(path) else b""
enc = "utf-16" if raw[:2] in (b"\xff\xfe", b"\xfe\xff") else "utf-8-sig"
text = raw.decode(enc) if raw else ""
lines = [l for l in text.splitlines() if not l.startswith("ActivationServer=")]
i = next((n for n, l in enumerate(lines) if l.strip().lower() == "[default]"), None)
if i is None:
    lines[:0] = ["[Default]"]; i = 0
lines.insert(i + 1, "ActivationServer=" + url)
open(path, "wb").write(("\r\n".join(lines) + "\r\n").encode(enc))
PY
mono stubs/ActivationServer/bin/Debug/net48/ActivationServer.exe "$PORT" >/dev/null &
SERVER=$!
trap 'kill $SERVER 2>/dev/null || true' EXIT
mono stubs/OutlookHost/bin/Debug/net48/OutlookHost.exe "${1:-stubs/mailbox.xml}"
