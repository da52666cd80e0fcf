#!/usr/bin/env python3
"""Helper for the Azure blob storage stand-in (Azurite): creates a container with public read access
('container' level) if missing and uploads a file to it as a block blob, signed with SharedKey
for Azurite's well-known development account.
Usage: put_blob.py <container> [<blobname> <file>] [--endpoint http://127.0.0.1:10000/devstoreaccount1]"""
import argparse, base64, hashlib, hmac, mimetypes, urllib.error, urllib.parse, urllib.request
from email.utils import formatdate

ACCOUNT = 'devstoreaccount1'
KEY = 'Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw=='


def request(method, url, body=b'', headers=None):
    headers = dict(headers or {}, **{'x-ms-date': formatdate(usegmt=True), 'x-ms-version': '2021-08-06'})
    u = urllib.parse.urlsplit(url)
    ctype = headers.setdefault('Content-Type', 'application/octet-stream')  # urllib would add its own
    canon_headers = ''.join('%s:%s\n' % (k.lower(), v) for k, v in sorted(headers.items(), key=lambda kv: kv[0].lower())
                            if k.lower().startswith('x-ms-'))
    canon_res = '/' + ACCOUNT + u.path + ''.join('\n%s:%s' % (k.lower(), v)
                                                for k, v in sorted(urllib.parse.parse_qsl(u.query)))
    to_sign = '\n'.join([method, '', '', str(len(body)) if body else '', '', ctype, '', '', '', '', '', '']) + '\n'
    sig = hmac.new(base64.b64decode(KEY), (to_sign + canon_headers + canon_res).encode(), hashlib.sha256).digest()
    headers['Authorization'] = 'SharedKey %s:%s' % (ACCOUNT, base64.b64encode(sig).decode())
    req = urllib.request.Request(url, data=body, method=method, headers=headers)
    try:
        with urllib.request.urlopen(req) as r:
            return r.status
    except urllib.error.HTTPError as e:
        if e.code == 409:
            return e.code
        raise SystemExit('%s %s: %s %s' % (method, url, e.code, e.read().decode(errors='replace')))


def main():
    p = argparse.ArgumentParser()
    p.add_argument('container')
    p.add_argument('blobname', nargs='?')
    p.add_argument('file', nargs='?')
    p.add_argument('--endpoint', default='http://127.0.0.1:10000/' + ACCOUNT)
    a = p.parse_args()
    base = a.endpoint.rstrip('/') + '/' + urllib.parse.quote(a.container)
    public = {'x-ms-blob-public-access': 'container'}
    if request('PUT', base + '?restype=container', headers=public) == 409:
        request('PUT', base + '?restype=container&comp=acl', headers=public)
    if not a.file:
        return
    with open(a.file, 'rb') as f:
        data = f.read()
    ctype = mimetypes.guess_type(a.file)[0] or 'application/octet-stream'
    request('PUT', base + '/' + urllib.parse.quote(a.blobname), data,
            {'x-ms-blob-type': 'BlockBlob', 'Content-Type': ctype})
    print(base + '/' + urllib.parse.quote(a.blobname))


if __name__ == '__main__':
    main()
