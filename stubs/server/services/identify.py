"""Stands in for the audio identification service of part 001 (ACRCloud, POST
http://ap-southeast-1.api.acrcloud.com/v1/identify) and the image search it takes covers from (Bing):
  v1/identify        form fields access_key, data_type=fingerprint, sample (base64), sample_bytes,
                     signature_version=1, signature, timestamp. The signature (base64 HMAC-SHA1 of
                     "POST\n/v1/identify\n{access_key}\n{data_type}\n{signature_version}\n{timestamp}"
                     with the key's secret, from KEYS) is checked; the sample is a fingerprint of the
                     extractor stand-in (stubs/native/acrcloud_extr.c, "ZFP1"), matched against the
                     catalogue tracks' fingerprints, made by the same library from the tracks' audio as
                     001 cuts it (mono 8 kHz WAV through ffmpeg): the best offset of the sample in a
                     track, loudness taken relative to its mean (a level change does not matter), wins
                     when its mean distance per window is under MAX_DISTANCE. Answers ACRCloud's JSON
                     (metadata.music[0]: title, artists[].name, album.name, genres[].name,
                     release_date, external_metadata) or its status "No result" (code 1001).
  images/async?q=..  Bing's image search page: the cover (th?id=) of the catalogue album whose album or
                     track title words all occur in the query, as <img src2="..."> like Bing's page.
  th?id=<album id>   the cover, a 300 px PNG of one colour per album (as the music service's images).
"""
import base64
import ctypes
import hashlib
import hmac
import html
import json
import os
import subprocess
import threading
import time
from urllib.parse import parse_qs, quote

from catalogue import TRACKS, audio_file, mbid, png

KEYS = {"YOUR_ACCESS_KEY_1": "YOUR_ACCESS_SECRET_1", "YOUR_ACCESS_KEY_2": "YOUR_ACCESS_SECRET_2"}
MAX_DISTANCE = 1.5
LIBRARY = os.path.join(os.path.dirname(os.path.dirname(os.path.dirname(os.path.abspath(__file__)))),
                       "native", "libacrcloud_extr_windows.so")
_lock = threading.Lock()
_prints = {}


def windows(fp):
    """The (loudness, zero crossings) pairs of a ZFP1 fingerprint, loudness less its mean; None if not one."""
    if len(fp) < 12 or fp[:4] != b"ZFP1":
        return None
    pairs = list(zip(fp[12::2], fp[13::2]))
    mean = sum(p[0] for p in pairs) / max(1, len(pairs))
    return [(p[0] - mean, p[1]) for p in pairs]


def track_print(t):
    """The fingerprint of the whole track, as 001 makes it: mono 8 kHz 16-bit WAV through the extractor."""
    with _lock:
        if t["id"] not in _prints:
            wav = subprocess.run(["ffmpeg", "-loglevel", "error", "-i", audio_file(t), "-ac", "1", "-ar", "8000",
                                  "-acodec", "pcm_s16le", "-f", "wav", "-"], capture_output=True, check=True).stdout
            lib = ctypes.CDLL(LIBRARY)
            lib.create_fingerprint.argtypes = [ctypes.c_char_p, ctypes.c_int, ctypes.POINTER(ctypes.c_void_p)]
            lib.free_fingerprint.argtypes = [ctypes.c_void_p]
            out = ctypes.c_void_p()
            size = lib.create_fingerprint(wav, len(wav), ctypes.byref(out))
            _prints[t["id"]] = windows(ctypes.string_at(out, size)) if size > 0 else []
            if size > 0:
                lib.free_fingerprint(out)
        return _prints[t["id"]]


def distance(sample, ref):
    """Mean distance per window at the best offset of the sample in ref, and that offset."""
    n = len(sample)
    return min((sum(abs(a[0] - b[0]) + abs(a[1] - b[1]) for a, b in zip(sample, ref[o:o + n])) / n, o)
               for o in range(max(1, len(ref) - n + 1)))


def status(code, msg, **more):
    return 200, "application/json", json.dumps(dict(status={"msg": msg, "code": code, "version": "1.0"}, **more))


def identify(req):
    form = {k: v[0] for k, v in parse_qs(req.body.decode("utf-8", "replace"), keep_blank_values=True).items()}
    key = form.get("access_key", "")
    if key not in KEYS:
        return status(3001, "Missing/Invalid Access Key")
    signed = "\n".join(["POST", "/v1/identify", key, form.get("data_type", ""), form.get("signature_version", ""),
                        form.get("timestamp", "")])
    expected = base64.b64encode(hmac.new(KEYS[key].encode(), signed.encode(), hashlib.sha1).digest()).decode()
    if not hmac.compare_digest(expected, form.get("signature", "")):
        return status(3014, "Invalid signature")
    try:
        sample = windows(base64.b64decode(form.get("sample", "")))
    except ValueError:
        sample = None
    if form.get("data_type") != "fingerprint" or not sample:
        return status(2004, "Can't generate fingerprint")
    best = min((distance(sample, track_print(t)) + (t,) for t in TRACKS if len(track_print(t)) >= len(sample)),
               key=lambda m: m[0], default=None)
    if best is None or best[0] >= MAX_DISTANCE:
        return status(1001, "No result")
    t = best[2]
    album = mbid(t["artist"], t["album"])
    music = {"title": t["title"], "artists": [{"name": t["artist"]}], "album": {"name": t["album"]},
             "genres": [{"name": t["genre"]}], "release_date": "%d-01-01" % t["year"], "duration_ms": t["duration"] * 1000,
             "play_offset_ms": best[1] * 125, "acrid": hashlib.md5(t["id"].encode()).hexdigest(),
             "external_metadata": {"spotify": {"album": {"id": album.replace("-", "")[:22]}},
                                   "itunes": {"album": {"id": int(album[:8], 16)}}}}
    return status(0, "Success", metadata={"music": [music], "timestamp_utc": time.strftime("%Y-%m-%d %H:%M:%S", time.gmtime())},
                  result_type=0)


def image_search(req):
    words = set(req.query.get("q", "").lower().split())
    hits = [t for t in TRACKS if set(t["album"].lower().split()) <= words] or \
           [t for t in TRACKS if set(t["title"].lower().split()) <= words]
    count = int(req.query.get("count") or 35)
    items = "".join('<a class="iusc"><img class="mimg" src2="%s/th?id=%s&amp;w=300&amp;h=300" alt="%s"></a>'
                    % (req.base, mbid(t["artist"], t["album"]), html.escape(t["album"] + " " + t["artist"]))
                    for t in list({mbid(t["artist"], t["album"]): t for t in hits}.values())[:count])
    return 200, "text/html; charset=utf-8", '<div class="dgControl" data-q="%s">%s</div>' % (quote(req.query.get("q", "")), items)


def cover(req):
    album = req.query.get("id", "")
    if not any(mbid(t["artist"], t["album"]) == album for t in TRACKS):
        return 404, "text/plain", "No such image\n"
    return 200, "image/png", png(300, album)


ROUTES = [("ap-southeast-1.api.acrcloud.com", "/v1/identify", identify),
          ("www.bing.com", "/images/async", image_search), ("www.bing.com", "/th", cover)]
