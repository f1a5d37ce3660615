"""Stands in for the maker's feedback service (Zenvitor.CommUtilities.Feedback POSTs its form to
$ZENVITOR_SERVER/feedback): every POSTed form (app, version, language, apptype, type, contact,
message, system, log...) is stored as one JSON line in feedback.jsonl in the data folder
($ZENVITOR_STUB_DATA, else $TMPDIR/zenvitor-stub-<port>) and answered "OK"; a form without a
message is refused (400). GET answers the stored forms.
"""
import json
import os
import tempfile
import threading
from urllib.parse import parse_qs

_lock = threading.Lock()


def store_file():
    folder = os.environ.get("ZENVITOR_STUB_DATA") or os.path.join(
        tempfile.gettempdir(), "zenvitor-stub-%s" % (os.environ.get("ZENVITOR_STUB_PORT") or 8765))
    os.makedirs(folder, exist_ok=True)
    return os.path.join(folder, "feedback.jsonl")


def feedback(req):
    path = store_file()
    if req.method != "POST":
        with _lock:
            return 200, "application/x-ndjson", open(path, encoding="utf-8").read() if os.path.exists(path) else ""
    form = {k: v if len(v) > 1 else v[0] for k, v in parse_qs(req.body.decode("utf-8"), keep_blank_values=True).items()}
    if not form.get("message", "").strip():
        return 400, "text/plain", "No message\n"
    with _lock, open(path, "a", encoding="utf-8") as f:
        f.write(json.dumps(form, ensure_ascii=False) + "\n")
    return 200, "text/plain", "OK\n"


ROUTES = [(None, "/feedback", feedback)]
