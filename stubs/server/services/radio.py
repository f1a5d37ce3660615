"""Stands in for the radio station directory of part 004 (Config.StationDirectoryUrl,
http://radio.vendor.example/), from the catalogue's stations:
  search?keyword=&language=&country=&page=  a result page in the markup RadioSearch.Search reads:
      the total after "SearchResultsTotal" as >N<, then per station <div class="SearchResult"> with
      <img src='logo'> and Listen('id','name','from') (name HTML- and JS-escaped, from JS-escaped);
      the keyword's words are looked for in name and genre, language and country by code or name
  listen?id=     the station's stream: the audio of its catalogue track
  logo/<id>.png  the station's logo
"""
import html
import pathlib

from catalogue import DATA, STATIONS, TRACKS, audio_file, find, matches, png

PER_PAGE = 20  # RadioStation.CountPerPage


def js(text):
    """Escapes for a JS string in single quotes; ( and ) too, as the reader's Listen\\(.*?\\) stops at )."""
    return "".join("\\x%02x" % ord(c) if c in "\\'()" else c for c in text)


def fits(value, code, names):
    return not value or value.lower() in (code.lower(), names.get(code, "").lower())


def search(req):
    q = req.query
    hits = [s for s in STATIONS if matches(q.get("keyword"), s["name"], s["genre"])
            and fits(q.get("language"), s["language"], DATA["languages"])
            and fits(q.get("country"), s["country"], DATA["countries"])]
    page = max(1, int(q.get("page") or 1))
    rows = ["<html><body>", '<p class="SearchResultsTotal">Stations found: <b>%d</b></p>' % len(hits)]
    for s in hits[(page - 1) * PER_PAGE:page * PER_PAGE]:
        origin = "%s, %s" % (s["city"], s["country"])
        rows.append('<div class="SearchResult"><img src=\'%s/logo/%s.png\'> <a href="#" onclick="Listen(\'%s\',\'%s\',\'%s\')">%s</a> %s</div>'
                    % (req.base, s["id"], s["id"], html.escape(js(s["name"])), js(origin), html.escape(s["name"]), s["genre"]))
    return 200, "text/html; charset=utf-8", "\n".join(rows + ["</body></html>"])


def listen(req):
    station = find(STATIONS, req.query.get("id"))
    if station is None:
        return 404, "text/plain", "No such station\n"
    return 200, "audio/mpeg", pathlib.Path(audio_file(find(TRACKS, station["track"])))


def logo(req):
    station = find(STATIONS, req.path.rsplit("/", 1)[-1][:-4])
    return (200, "image/png", png(48, station["id"])) if station else (404, "text/plain", "No logo\n")


ROUTES = [("radio.vendor.example", "/search", search), ("radio.vendor.example", "/listen", listen),
          ("radio.vendor.example", "/logo/", logo)]
