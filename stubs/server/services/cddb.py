"""Stands in for a CDDB server (freedb's CDDB protocol over HTTP, cddb.cgi?cmd=...&hello=...&proto=6), the
album information service the CD recorder component asks (stubs/AudioSoundRecorder, setting
ZENVITOR_CDDB_SERVER, by default http://freedb.freedb.org/~cddb/cddb.cgi). Its discs are the catalogue's
albums, and every part of an album in track order (a disc holding some of its tracks), their track
lengths the catalogue tracks' durations:
  cmd=sites                                   210 and this server's site line
  cmd=cddb query <discid> <n> <offsets> <secs>  the discs whose track lengths (from the frame offsets) are
                                              each within TOLERANCE s of the query's: 200 one, 211 several,
                                              202 none
  cmd=cddb read <category> <discid>           210 and the disc's xmcd entry (DTITLE artist / album, DYEAR,
                                              DGENRE, TTITLEn), 401 if no disc has that id
The category is the genre when freedb has it, else misc. Covers come from the image search of
services/identify.py.
"""
from itertools import combinations

from catalogue import TRACKS

TOLERANCE = 3
CATEGORIES = {"blues", "classical", "country", "data", "folk", "jazz", "misc", "newage", "reggae", "rock", "soundtrack"}


def disc_id(offsets, seconds):
    """freedb's disc id: frame offsets (75 a second, first track at 150) and the disc's length in seconds."""
    digits = sum(sum(int(d) for d in str(o // 75)) for o in offsets)
    return "%08x" % ((digits % 0xff) << 24 | (seconds - offsets[0] // 75) << 8 | len(offsets))


def discs():
    """(category, disc id, tracks) for every part of every album, tracks in album order."""
    albums = {}
    for t in TRACKS:
        albums.setdefault((t["artist"], t["album"]), []).append(t)
    for tracks in albums.values():
        category = tracks[0]["genre"] if tracks[0]["genre"] in CATEGORIES else "misc"
        for n in range(len(tracks), 0, -1):
            for part in combinations(tracks, n):
                offsets = [150 + 75 * sum(t["duration"] for t in part[:i]) for i in range(n)]
                yield category, disc_id(offsets, 2 + sum(t["duration"] for t in part)), part


def entry(category, did, part):
    year, genre = min(t["year"] for t in part), part[0]["genre"]
    offsets = [150 + 75 * sum(t["duration"] for t in part[:i]) for i in range(len(part))]
    lines = ["210 %s %s CD database entry follows (until terminating `.')" % (category, did), "# xmcd", "#",
             "# Track frame offsets:"] + ["#\t%d" % o for o in offsets] + [
             "#", "# Disc length: %d seconds" % (2 + sum(t["duration"] for t in part)), "#", "# Revision: 0",
             "# Submitted via: zenvitor-stand-in 1.0", "#", "DISCID=" + did,
             "DTITLE=%s / %s" % (part[0]["artist"], part[0]["album"]), "DYEAR=%d" % year, "DGENRE=" + genre]
    lines += ["TTITLE%d=%s" % (i, t["title"]) for i, t in enumerate(part)]
    return lines + ["EXTD="] + ["EXTT%d=" % i for i in range(len(part))] + ["PLAYORDER=", "."]


def cgi(req):
    cmd = req.query.get("cmd", "").split()
    if not req.query.get("hello"):
        return reply(["500 Command syntax error: incorrect number of arguments."])
    if cmd[:1] == ["sites"]:
        host, _, port = req.base[len("http://"):].partition(":")
        return reply(["210 OK, site information follows (until terminating `.')",
                      "%s http %s %s N000.00 W000.00 Zenvitor stand-in CDDB server" % (host, port or 80, req.path), "."])
    if cmd[:2] == ["cddb", "query"] and len(cmd) > 4 and all(c.isdigit() for c in cmd[3:]) and len(cmd) == 5 + int(cmd[3]):
        offsets, seconds = [int(c) for c in cmd[4:-1]], int(cmd[-1])
        lengths = [(b - a) / 75 for a, b in zip(offsets, offsets[1:] + [seconds * 75])]
        found = ["%s %s %s / %s" % (c, d, p[0]["artist"], p[0]["album"]) for c, d, p in discs()
                 if len(p) == len(lengths) and all(abs(t["duration"] - s) <= TOLERANCE for t, s in zip(p, lengths))]
        if not found:
            return reply(["202 No match for disc ID %s." % cmd[2]])
        if len(found) == 1:
            return reply(["200 " + found[0]])
        return reply(["211 Found inexact matches, list follows (until terminating `.')"] + found + ["."])
    if cmd[:2] == ["cddb", "read"] and len(cmd) == 4:
        part = next((e for e in discs() if e[:2] == (cmd[2], cmd[3])), None)
        return reply(entry(*part) if part else ["401 %s %s No such CD entry in database." % (cmd[2], cmd[3])])
    return reply(["500 Unrecognized command."])


def reply(lines):
    return 200, "text/plain; charset=utf-8", "\r\n".join(lines) + "\r\n"


ROUTES = [("freedb.freedb.org", "/~cddb/cddb.cgi", cgi)]
