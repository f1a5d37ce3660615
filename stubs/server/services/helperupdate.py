"""Stands in for the update server of the video helper (006 YTHelper.Update), support.example. YTHelper asks it
over https://, which this server can't serve (CONNECT gets 405), so only a direct request reaches it:
  update/video-downoloader-helper/video-downloader-update.php?id=<version>
      the client sends its helper's version as YTHelper reads it (yt-dlp 2023.03.04 -> 20230304). When
      the yt-dlp of this machine is newer, the answer is <zenvitor><id/><url/><md5/></zenvitor> naming
      it; otherwise an empty answer (no update).
  update/video-downoloader-helper/yt-dlp   that helper program
"""
import functools
import hashlib
import pathlib
import re
import subprocess

HOST = "support.example"
FOLDER = "/update/video-downoloader-helper/"
HELPER = pathlib.Path("/usr/bin/yt-dlp")


@functools.lru_cache(maxsize=1)
def latest():
    """The version of this machine's helper, read the way YTHelper reads it (first three parts)."""
    out = subprocess.run([str(HELPER), "--version"], capture_output=True, text=True).stdout
    parts = (re.search(r"[\d.]+", out) or re.match("", "")).group(0).split(".")
    return int("".join(parts[:3])) if len(parts) >= 3 else 0


def check(req):
    asked = req.query.get("id", "")
    if not asked.isdigit():
        return 400, "text/plain", "id must be the helper's version\n"
    if int(asked) >= latest():
        return 200, "text/xml", ""
    md5 = hashlib.md5(HELPER.read_bytes()).hexdigest()
    return 200, "text/xml", "<zenvitor><id>%d</id><url>%s%syt-dlp</url><md5>%s</md5></zenvitor>" % (
        latest(), req.base, FOLDER, md5)


def helper(req):
    return 200, "application/octet-stream", HELPER


ROUTES = [(HOST, FOLDER + "video-downloader-update.php", check), (HOST, FOLDER + "yt-dlp", helper)]
