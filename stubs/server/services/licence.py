"""Stands in for the maker's licence service (AppConfig.AppLicenseService,
http://license.vendor.example/register, a POSTed form product, version, email, code, see
RegisterMgr.Confirm). It refuses every registration: it answers "INVALID" (or "MISSING" when the
e-mail or code is empty), never the "OK" that RegisterMgr takes for an accepted code.
"""
from urllib.parse import parse_qs


def register(req):
    form = {k: v[0] for k, v in parse_qs(req.body.decode("utf-8"), keep_blank_values=True).items()}
    if not form.get("email", "").strip() or not form.get("code", "").strip():
        return 200, "text/plain", "MISSING\n"
    return 200, "text/plain", "INVALID\n"


ROUTES = [("license.vendor.example", "/register", register)]
