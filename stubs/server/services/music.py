"""Stands in for the music information service of part 009 (Last.fm web API 2.0, Config.LastFMApiUrl,
http://ws.audioscrobbler.com/2.0/), from the catalogue's tracks; page and limit page the lists:
  method=track.search&track=KW          JSON: tracks whose title, artist or album hold the keyword's words
  method=artist.gettoptracks&artist=KW  XML: the tracks of the matching artists, most listened first
  method=track.getInfo&mbid=ID (or &artist=&track=)  XML: one track with duration (ms), artist, album
  serve/<px>s/<name>.png                the images the answers name (a tiny PNG of one colour)
Failures answer like the service: <lfm status="failed"><error code="N">...</error></lfm>.
"""
import json
from urllib.parse import quote_plus
from xml.etree.ElementTree import Element, SubElement, tostring

from catalogue import TRACKS, matches, mbid, png

SIZES = [("small", 34), ("medium", 64), ("large", 174), ("extralarge", 300)]


def listeners(t):
    return 1000 * (len(TRACKS) - TRACKS.index(t))


def link(req, *names):
    return req.base + "/music/" + "/_/".join(quote_plus(n) for n in names)


def images(req, t):
    return [(size, "%s/serve/%ds/%s.png" % (req.base, px, mbid(t["artist"], t["album"]))) for size, px in SIZES]


def add(parent, tag, text=None, **attrs):
    node = SubElement(parent, tag, {k: str(v) for k, v in attrs.items()})
    node.text = None if text is None else str(text)
    return node


def add_track(req, parent, t, **attrs):
    node = add(parent, "track", **attrs)
    for tag, text in [("name", t["title"]), ("mbid", t["id"]), ("url", link(req, t["artist"], t["title"])),
                      ("listeners", listeners(t)), ("playcount", 7 * listeners(t))]:
        add(node, tag, text)
    artist = add(node, "artist")
    for tag, text in [("name", t["artist"]), ("mbid", mbid(t["artist"])), ("url", link(req, t["artist"]))]:
        add(artist, tag, text)
    return node


def xml(root):
    return 200, "text/xml; charset=utf-8", b'<?xml version="1.0" encoding="utf-8"?>\n' + tostring(root, "utf-8")


def failed(code, message):
    root = Element("lfm", status="failed")
    add(root, "error", message, code=code)
    return xml(root)


def api(req):
    q = req.query
    method, page, limit = q.get("method", "").lower(), max(1, int(q.get("page") or 1)), max(1, int(q.get("limit") or 50))
    if method == "track.search":
        found = [t for t in TRACKS if matches(q.get("track"), t["title"], t["artist"], t["album"])]
        shown = found[(page - 1) * limit:page * limit]
        return 200, "application/json", json.dumps({"results": {
            "opensearch:Query": {"#text": "", "role": "request", "searchTerms": q.get("track", ""), "startPage": str(page)},
            "opensearch:totalResults": str(len(found)), "opensearch:startIndex": str((page - 1) * limit),
            "opensearch:itemsPerPage": str(limit),
            "trackmatches": {"track": [{"name": t["title"], "artist": t["artist"], "url": link(req, t["artist"], t["title"]),
                                        "listeners": str(listeners(t)), "mbid": t["id"],
                                        "image": [{"#text": u, "size": s} for s, u in images(req, t)]} for t in shown]},
            "@attr": {"for": q.get("track", "")}}})
    if method == "artist.gettoptracks":
        found = sorted((t for t in TRACKS if matches(q.get("artist"), t["artist"])), key=listeners, reverse=True)
        if not q.get("artist", "").strip() or not found:
            return failed(6, "The artist you supplied could not be found")
        root = Element("lfm", status="ok")
        top = add(root, "toptracks", artist=found[0]["artist"], page=page, perPage=limit,
                  totalPages=(len(found) + limit - 1) // limit, total=len(found))
        for rank, t in enumerate(found[(page - 1) * limit:page * limit], (page - 1) * limit + 1):
            node = add_track(req, top, t, rank=rank)
            for size, url in images(req, t):
                add(node, "image", url, size=size)
        return xml(root)
    if method == "track.getinfo":
        t = next((t for t in TRACKS if t["id"] == q.get("mbid") or not q.get("mbid") and
                  (t["artist"].lower(), t["title"].lower()) == (q.get("artist", "").lower(), q.get("track", "").lower())), None)
        if t is None:
            return failed(6, "Track not found")
        root = Element("lfm", status="ok")
        node = add_track(req, root, t)
        add(node, "duration", t["duration"] * 1000)
        album = add(node, "album", position=[x for x in TRACKS if x["album"] == t["album"]].index(t) + 1)
        for tag, text in [("artist", t["artist"]), ("title", t["album"]), ("mbid", mbid(t["artist"], t["album"])),
                          ("url", link(req, t["artist"], t["album"]))]:
            add(album, tag, text)
        for size, url in images(req, t):
            add(album, "image", url, size=size)
        add(add(add(node, "toptags"), "tag"), "name", t["genre"])
        return xml(root)
    return failed(3, "Invalid Method - No method with that name in this package")


def image(req):
    px = req.path.split("/")[-2].rstrip("s")
    return 200, "image/png", png(int(px) if px.isdigit() else 64, req.path.rsplit("/", 1)[-1])


ROUTES = [("ws.audioscrobbler.com", "/2.0", api), ("ws.audioscrobbler.com", "/serve/", image)]
