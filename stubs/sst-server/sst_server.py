#!/usr/bin/python3
# Stands in for the two outside SST servers the UKFSST driver downloads from:
#  - the http cgi scripts (reynolds_extract.py, gac8day_extract.py, gac3day_extract.py) that answer a
#    lon1/lon2/lat1/lat2/year1/day1/year2/day2 query with a zip of text grids "lat<TAB>lon<TAB>sst",
#    served here as a proxy-style http server (runs set http_proxy=http://127.0.0.1:PORT);
#  - the anonymous FTP archive of gzip'd classic netCDF GHRSST files (/allData/ghrsst/data/...),
#    served on 127.0.0.1 (port 21) through pyftpdlib.
# Every answer is computed from the request: a plain zonal SST field that follows the season, with
# the cells south of 78S counted as land (fill value in netCDF, "nan" in text grids).
# Usage: sst_server.py [--http-port 8021] [--ftp-port 21] [--host 127.0.0.1]
import argparse, datetime, errno, gzip, io, math, re, struct, sys, tempfile, threading, zipfile
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs

LAND_SOUTH_OF = -78.0
FILL = -32768


def sst(lat, date):
    """Degrees Celsius at a latitude on a date: warmest at the equator, the warm belt following the sun."""
    doy = date.timetuple().tm_yday
    shift = 5.0 * math.sin(2 * math.pi * (doy - 81) / 365.25)
    return -1.8 + 30.0 * math.cos(math.radians(lat - shift)) ** 2


def is_land(lat):
    return lat < LAND_SOUTH_OF


# ---- http: zip of text grids ----

def periods(kind, first, last):
    """(start, end) dates of the composite periods overlapping first..last."""
    if kind == 'reynolds':
        start = first - datetime.timedelta(days=(first.weekday() + 1) % 7)   # weeks run Sunday to Saturday
        while start <= last:
            yield start, start + datetime.timedelta(days=6)
            start += datetime.timedelta(days=7)
        return
    step = 8 if kind == 'gac8day' else 3                                     # composites restart on Jan 1
    day = first
    while day <= last:
        jan1 = datetime.date(day.year, 1, 1)
        start = jan1 + datetime.timedelta(days=(day - jan1).days // step * step)
        end = min(start + datetime.timedelta(days=step - 1), datetime.date(day.year, 12, 31))
        yield start, end
        day = end + datetime.timedelta(days=1)


def centres(lo, hi, res):
    """Cell centres of a grid of resolution res (aligned on 0) lying within lo..hi."""
    k = math.ceil(lo / res - 0.5)
    while (k + 0.5) * res <= hi:
        yield (k + 0.5) * res
        k += 1


def grid_zip(kind, q):
    lon1, lon2, lat1, lat2 = (float(q[k][0]) for k in ('lon1', 'lon2', 'lat1', 'lat2'))
    first = datetime.date(int(q['year1'][0]), 1, 1) + datetime.timedelta(days=int(q['day1'][0]))
    last = datetime.date(int(q['year2'][0]), 1, 1) + datetime.timedelta(days=int(q['day2'][0]))
    if lon2 < lon1:
        lon2 += 360
    res = 1.0 if kind == 'reynolds' else 0.5
    prefix = 'RS' if kind == 'reynolds' else 'AG'
    lats = sorted(centres(max(lat1, -90), min(lat2, 90), res), reverse=True)
    lons = ['%g' % (x % 360) for x in centres(lon1, lon2, res)]
    out = io.BytesIO()
    with zipfile.ZipFile(out, 'w', zipfile.ZIP_DEFLATED) as z:
        for start, end in periods(kind, first, last):
            mid = start + (end - start) / 2
            lines = []
            for lat in lats:
                value = 'nan' if is_land(lat) else '%.2f' % sst(lat, mid)
                lines.extend('%g\t%s\t%s\n' % (lat, lon, value) for lon in lons)
            name = '%s%s_%s.xyz' % (prefix, start.strftime('%Y%j'), end.strftime('%Y%j'))
            z.writestr(name, ''.join(lines))
    return out.getvalue()


class CgiHandler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlsplit(self.path)                 # absolute URI when reached as a proxy
        m = re.fullmatch(r'/cgi-bin/(reynolds|gac8day|gac3day)_extract\.py', url.path)
        if not m:
            return self.send_error(404)
        try:
            body = grid_zip(m.group(1), parse_qs(url.query))
        except (KeyError, ValueError) as e:
            return self.send_error(400, 'bad query: %s' % e)
        self.send_response(200)
        self.send_header('Content-Type', 'application/zip')
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)


# ---- ftp: gzip'd classic netCDF GHRSST files ----

def nc_classic(dims, gatts, variables, numrecs):
    """A CDF-1 file. dims: [(name, length or 0 for the record dimension)]; attributes: [(name, type, values)];
    variables: [(name, dimids, atts, type, data bytes per record or whole)]. Types: 2 char, 3 short, 4 int, 5 float."""
    fmt = {2: 'c', 3: 'h', 4: 'i', 5: 'f'}

    def pad(b):
        return b + b'\0' * (-len(b) % 4)

    def name(s):
        return struct.pack('>i', len(s)) + pad(s.encode())

    def atts(lst):
        if not lst:
            return struct.pack('>ii', 0, 0)
        out = struct.pack('>ii', 12, len(lst))
        for n, t, v in lst:
            data = v.encode() if t == 2 else struct.pack('>%d%s' % (len(v), fmt[t]), *v)
            out += name(n) + struct.pack('>ii', t, len(v)) + pad(data)
        return out

    record = [dims[d[0]][1] == 0 if d else False for _, d, _, _, _ in variables]
    head = b'CDF\x01' + struct.pack('>i', numrecs)
    head += struct.pack('>ii', 10, len(dims)) + b''.join(name(n) + struct.pack('>i', l) for n, l in dims)
    head += atts(gatts) + struct.pack('>ii', 11, len(variables))
    size = len(head) + sum(len(name(v[0])) + 4 + 4 * len(v[1]) + len(atts(v[2])) + 12 for v in variables)
    fixed = [len(pad(v[4])) for v, r in zip(variables, record) if not r]
    recsize = sum(len(pad(v[4])) for v, r in zip(variables, record) if r)
    begin_fixed, begin_rec = size, size + sum(fixed)
    body_fixed, body_rec = b'', b''
    for (n, d, a, t, data), r in zip(variables, record):
        vsize = len(pad(data))
        if r:
            begin, begin_rec = begin_rec, begin_rec + vsize
            body_rec += pad(data)
        else:
            begin, begin_fixed = begin_fixed, begin_fixed + vsize
            body_fixed += pad(data)
        head += name(n) + struct.pack('>i', len(d)) + b''.join(struct.pack('>i', i) for i in d)
        head += atts(a) + struct.pack('>iii', t, vsize, begin)
    assert len(head) == size and len(body_rec) == recsize * numrecs
    return head + body_fixed + body_rec


def ghrsst_file(date, res, var):
    nlat, nlon = round(180 / res), round(360 / res)
    lats = [-90 + (i + 0.5) * res for i in range(nlat)]
    lons = [-180 + (j + 0.5) * res for j in range(nlon)]
    rows = []
    for lat in lats:
        v = FILL if is_land(lat) else round(sst(lat, date) / 0.01)     # add_offset 273.15 K, 0.01 K steps
        rows.append(struct.pack('>h', v) * nlon)
    day = date.isoformat()
    gatts = [('title', 2, 'Stand-in GHRSST field'), ('start_date', 2, day), ('stop_date', 2, day),
             ('southernmost_latitude', 5, [-90.0]), ('northernmost_latitude', 5, [90.0]),
             ('westernmost_longitude', 5, [-180.0]), ('easternmost_longitude', 5, [180.0]),
             ('spatial_resolution', 2, '%g degree' % res)]
    seconds = (date - datetime.date(1981, 1, 1)).days * 86400
    variables = [
        ('time', [0], [('units', 2, 'seconds since 1981-01-01 00:00:00')], 4, struct.pack('>i', seconds)),
        ('lat', [1], [('units', 2, 'degrees_north')], 5, struct.pack('>%df' % nlat, *lats)),
        ('lon', [2], [('units', 2, 'degrees_east')], 5, struct.pack('>%df' % nlon, *lons)),
        (var, [0, 1, 2], [('_FillValue', 3, [FILL]), ('add_offset', 5, [273.15]), ('scale_factor', 5, [0.01]),
                          ('units', 2, 'kelvin')], 3, b''.join(rows))]
    nc = nc_classic([('time', 0), ('lat', nlat), ('lon', nlon)], gatts, variables, 1)
    return gzip.compress(nc, 6)


GHRSST = re.compile(r'/allData/ghrsst/data/(?:'
                    r'(?P<l2p>L2P_GRIDDED/AMSRE/REMSS)/(?P<y>\d{4})/(?P<d>\d{3})/(?P<f>\d{8})'
                    r'-AMSRE-REMSS-L2P_GRIDDED_25-amsre_(?P<f2>\d{8})v5-v01'
                    r'|(?P<l4>L4/GLOB/REMSS/mw_ir_OI)/(?P<y4>\d{4})/(?P<d4>\d{3})/(?P<g>\d{8})'
                    r'-REMSS-L4HRfnd-GLOB-v01-fv0(?:[123]-mw_ir|3-mw_ir_rt)_OI)\.nc\.gz')


def ghrsst_answer(path):
    """The gzip'd netCDF file at that archive path, or None when the archive holds no such name."""
    m = GHRSST.fullmatch(path)
    if not m:
        return None
    try:
        y, d, f = (m.group('y'), m.group('d'), m.group('f')) if m.group('l2p') else (m.group('y4'), m.group('d4'), m.group('g'))
        folder = datetime.date(int(y), 1, 1) + datetime.timedelta(days=int(d) - 1)
        date = datetime.datetime.strptime(f, '%Y%m%d').date()
    except ValueError:
        return None
    if folder.year != int(y):
        return None
    if m.group('l2p'):
        ok = date == folder and m.group('f2') == f
    else:
        ok = (date - folder).days in (0, 2)   # the L4 archive also files the analysis dated two days on
    if not ok:
        return None
    return ghrsst_file(date, 0.25, 'sea_surface_temperature') if m.group('l2p') else ghrsst_file(date, 0.1, 'analysed_sst')


def run_ftp(host, port):
    from pyftpdlib.authorizers import DummyAuthorizer
    from pyftpdlib.filesystems import AbstractedFS
    from pyftpdlib.handlers import FTPHandler
    from pyftpdlib.servers import ThreadedFTPServer

    class Answer(io.BytesIO):
        name = ''

    class ComputedFS(AbstractedFS):
        def open(self, filename, mode):
            data = ghrsst_answer(self.fs2ftp(filename))
            if data is None or 'r' not in mode:
                raise OSError(errno.ENOENT, 'No such file')
            f = Answer(data)
            f.name = filename
            return f

    authorizer = DummyAuthorizer()
    authorizer.add_anonymous(tempfile.mkdtemp(prefix='sst-ftp-'), perm='elr')   # an empty root: nothing stored
    handler = type('Handler', (FTPHandler,), {'authorizer': authorizer, 'abstracted_fs': ComputedFS,
                                               'use_sendfile': False, 'banner': 'SST stand-in ready.'})
    ThreadedFTPServer((host, port), handler).serve_forever()


def main():
    p = argparse.ArgumentParser(description='Stand-in SST servers (http cgi scripts and GHRSST FTP).')
    p.add_argument('--host', default='127.0.0.1')
    p.add_argument('--http-port', type=int, default=8021)
    p.add_argument('--ftp-port', type=int, default=21)
    a = p.parse_args()
    threading.Thread(target=run_ftp, args=(a.host, a.ftp_port), daemon=True).start()
    http = ThreadingHTTPServer((a.host, a.http_port), CgiHandler)
    print('SST stand-in: http proxy on %s:%d, ftp on %s:%d' % (a.host, a.http_port, a.host, a.ftp_port), flush=True)
    try:
        http.serve_forever()
    except KeyboardInterrupt:
        sys.exit(0)


if __name__ == '__main__':
    main()
