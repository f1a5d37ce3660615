"""The stand-in server's small catalogue (catalogue.json), shared by its services and the yt-dlp
stand-in: keyword matching, the tracks' audio (made by ffmpeg on first use into a cache folder outside
git: $ZENVITOR_STUB_CACHE, else ~/.cache/zenvitor-stub) and tiny generated PNG images."""
import hashlib
import json
import os
import struct
import subprocess
import threading
import uuid
import zlib

HERE = os.path.dirname(os.path.abspath(__file__))
with open(os.path.join(HERE, "catalogue.json"), encoding="utf-8") as f:
    DATA = json.load(f)
TRACKS, STATIONS = DATA["tracks"], DATA["stations"]
ARTISTS = list(dict.fromkeys(t["artist"] for t in TRACKS))
CACHE = os.environ.get("ZENVITOR_STUB_CACHE") or os.path.join(
    os.environ.get("XDG_CACHE_HOME") or os.path.expanduser("~/.cache"), "zenvitor-stub")
VIDEO_SITE = "http://video.example"  # the video site the yt-dlp stand-in's answers point at

# One wave shape per artist (sine, square, saw, triangle); X is the phase in cycles of a 2 s chirp.
SHAPES = ["sin(2*PI*X)", "sgn(sin(2*PI*X))", "2*(X-floor(X+0.5))", "2/PI*asin(sin(2*PI*X))"]
_lock = threading.Lock()


def matches(keyword, *fields):
    """Every word of the keyword occurs in one of the fields, case ignored; a blank keyword matches."""
    text = " ".join(str(f) for f in fields).lower()
    return all(w in text for w in (keyword or "").lower().split())


def find(items, item_id):
    return next((i for i in items if i["id"] == item_id), None)


def mbid(*parts):
    """A stable MusicBrainz-like id for an artist or album."""
    return str(uuid.uuid5(uuid.NAMESPACE_URL, "/".join(parts)))


def audio_file(track):
    """The track's MP3: a chirp of the track's length, shape by artist, pitch by position."""
    path = os.path.join(CACHE, track["id"] + ".mp3")
    with _lock:
        if not os.path.exists(path):
            os.makedirs(CACHE, exist_ok=True)
            part = "%s.%d.part" % (path, os.getpid())
            i = TRACKS.index(track)
            phase = "(%d*mod(t\\,2)+30*mod(t\\,2)^2)" % (220 + 40 * i)
            expr = "0.4*" + SHAPES[ARTISTS.index(track["artist"]) % len(SHAPES)].replace("X", phase)
            subprocess.run(["ffmpeg", "-loglevel", "error", "-y", "-f", "lavfi", "-i",
                            "aevalsrc=%s:s=22050:d=%d" % (expr, track["duration"]), "-ac", "1", "-b:a", "48k",
                            "-metadata", "title=" + track["title"], "-metadata", "artist=" + track["artist"],
                            "-f", "mp3", part], check=True)
            os.replace(part, path)
    return path


def png(size, seed):
    """A square PNG of one colour taken from the seed."""
    rgb = hashlib.md5(seed.encode()).digest()[:3]
    raw = b"".join(b"\0" + rgb * size for _ in range(size))

    def chunk(kind, data):
        return struct.pack(">I", len(data)) + kind + data + struct.pack(">I", zlib.crc32(kind + data))
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", size, size, 8, 2, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(raw)) + chunk(b"IEND", b""))
