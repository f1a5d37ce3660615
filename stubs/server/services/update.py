"""Stands in for the maker's update service (AppConfig.AppUpdateService,
http://update.vendor.example/check?product=<App.CommonName>&version=<App.Version>): answers two
lines, the newest version of the product and its download page, from NEWEST below. A product it
doesn't know gets 404; a version newer than the table's (a build of its own) is answered as the
newest, so no update is offered.
"""
import re

NEWEST = {
    "StreamingAudioRecorder": ("4.3.9.0", "http://www.vendor.example/download/streaming-audio-recorder"),
}


def number(text):
    match = re.search(r"\d+(\.\d+)*", text or "")
    return tuple(int(p) for p in match.group(0).split(".")) if match else ()


def check(req):
    product, version = req.query.get("product", ""), req.query.get("version", "")
    if product not in NEWEST:
        return 404, "text/plain", "Unknown product %s\n" % product
    newest, page = NEWEST[product]
    if number(version) > number(newest):
        newest = ".".join(str(p) for p in number(version))
    return 200, "text/plain", "%s\n%s\n" % (newest, page)


ROUTES = [("update.vendor.example", "/check", check)]
