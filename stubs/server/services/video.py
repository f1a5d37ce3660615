"""Stands in for the video site the yt-dlp stand-in's answers point at (catalogue.VIDEO_SITE,
http://video.example), one video per catalogue track, the video id being the track id:
  watch?v=<id>    the video's page, its media in an <audio> element and og:video
                  (&cut=1 is handed on to the media address)
  media/<id>.mp3  the media: the track's audio (catalogue.audio_file); with ?cut=1 and no Range header,
                  the connection drops after half of it, as a network that fails mid-download
  thumb/<id>.png  the thumbnail
"""
import html
import pathlib
from urllib.parse import urlsplit

from catalogue import TRACKS, VIDEO_SITE, audio_file, find, png

HOST = urlsplit(VIDEO_SITE).hostname


def watch(req):
    t = find(TRACKS, req.query.get("v"))
    if t is None:
        return 404, "text/html", "<html><body>Video unavailable</body></html>"
    title, media = html.escape("%s - %s" % (t["artist"], t["title"])), "%s/media/%s.mp3" % (req.base, t["id"])
    media += "?cut=1" if req.query.get("cut") else ""
    return 200, "text/html; charset=utf-8", (
        '<!DOCTYPE html><html><head><title>%s</title><meta property="og:title" content="%s">'
        '<meta property="og:video" content="%s"><meta property="og:image" content="%s/thumb/%s.png"></head>'
        '<body><h1>%s</h1><audio controls src="%s"></audio></body></html>' % (title, title, media, req.base, t["id"], title, media))


def media(req):
    t = find(TRACKS, req.path.rsplit("/", 1)[-1][:-4])
    if t and req.query.get("cut") and "Range" not in req.headers:
        data = pathlib.Path(audio_file(t)).read_bytes()
        return 200, "audio/mpeg", data[:len(data) // 2], {"Content-Length": str(len(data))}
    return (200, "audio/mpeg", pathlib.Path(audio_file(t))) if t else (404, "text/plain", "No such media\n")


def thumb(req):
    t = find(TRACKS, req.path.rsplit("/", 1)[-1][:-4])
    return (200, "image/png", png(120, t["id"])) if t else (404, "text/plain", "No such thumbnail\n")


ROUTES = [(HOST, "/watch", watch), (HOST, "/media/", media), (HOST, "/thumb/", thumb)]
