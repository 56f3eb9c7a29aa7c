#!/usr/bin/env python3
"""Makes the map data shipped beside ALBENO.exe from Natural Earth's 1:110m land (public domain),
as packed in the npm package world-atlas 2.0.2 (land-110m.json, TopoJSON).

  world.110m.coast       text: each ring of land starts with a line "> 1" (a hole, i.e. a lake, "> 0"),
                         then one "longitude latitude" line per point, in degrees; lines starting
                         with ";" are comments. A ring's longitudes run on across 180 (so they may
                         lie a little outside -180..180) and a ring round a pole is closed through
                         it. It fits modPublic's Map(1, 8243) and mapindex(282).
  world.10min.elevation  (written gzip'd as world.10min.elevation.gz) 1081 rows (90N to 90S) x 2161 columns (180W to 180E), one Int16
                         little-endian each, at 10-minute steps: LAND metres on land, SEA on sea.
                         There is no bathymetry here: every sea cell gets the same nominal depth.

Usage: python3 make_map_data.py [land-110m.json] [output folder]
Without a file it runs `npm pack world-atlas@2.0.2` in a temporary folder and reads the file from it.
"""
import gzip, json, math, os, subprocess, sys, tarfile, tempfile
from array import array

LAND, SEA = 1, -4000   # nominal height of land and depth of sea, metres
STEPS = 6              # grid cells per degree


def load_topojson(path):
    if path:
        with open(path) as f:
            return json.load(f)
    with tempfile.TemporaryDirectory() as tmp:
        subprocess.run(["npm", "pack", "world-atlas@2.0.2"], cwd=tmp, check=True, stdout=subprocess.DEVNULL, stderr=subprocess.DEVNULL)
        with tarfile.open(os.path.join(tmp, "world-atlas-2.0.2.tgz")) as tar:
            return json.load(tar.extractfile("package/land-110m.json"))


def rings(topo):
    """Yields (is_land, [(lon, lat), ...]) for every ring of the land object; arcs are delta-coded."""
    (sx, sy), (tx, ty) = topo["transform"]["scale"], topo["transform"]["translate"]
    arcs = []
    for arc in topo["arcs"]:
        x = y = 0
        points = []
        for dx, dy in arc:
            x, y = x + dx, y + dy
            points.append((round(x * sx + tx, 2), round(y * sy + ty, 2)))
        arcs.append(points)
    for geometry in topo["objects"]["land"]["geometries"]:
        polygons = geometry["arcs"] if geometry["type"] == "MultiPolygon" else [geometry["arcs"]]
        for polygon in polygons:
            for n, ring in enumerate(polygon):
                points = []
                for i in ring:
                    arc = arcs[i] if i >= 0 else arcs[~i][::-1]
                    points.extend(arc[1:] if points else arc)
                yield n == 0, unwrap(points)


def unwrap(points):
    """Makes a ring's longitudes continuous across 180 (they may then pass it), closes a ring that
    circles a pole through that pole, and moves the ring by whole turns to centre it in -180..180."""
    out = [points[0]]
    for lon, lat in points[1:]:
        out.append((lon + 360 * round((out[-1][0] - lon) / 360), lat))
    if abs(out[-1][0] - out[0][0]) > 180:
        pole = -90 if sum(lat for _, lat in out) < 0 else 90
        out += [(out[-1][0], pole), (out[0][0], pole), out[0]]
    lons = [lon for lon, _ in out]
    shift = -360 * math.floor(((min(lons) + max(lons)) / 2 + 180) / 360)
    return [(lon + shift, lat) for lon, lat in out]


def write_coast(all_rings, path):
    with open(path, "w", newline="\n") as f:
        f.write("; Natural Earth 1:110m land (world-atlas 2.0.2). > 1 starts a land ring, > 0 a lake\n")
        for land, points in all_rings:
            f.write("> %d\n" % land)
            for lon, lat in points:
                f.write("%g %g\n" % (lon, lat))


def write_elevation(all_rings, path):
    # Each land ring and the lakes after it form one polygon, filled by the even-odd rule.
    polygons = []
    for land, points in all_rings:
        if land:
            polygons.append([])
        polygons[-1] += [(points[k], points[k + 1]) for k in range(len(points) - 1)]
    width = 360 * STEPS + 1
    grid = array("h")
    for row in range(180 * STEPS + 1):
        lat = 90 - row / STEPS
        cells = [SEA] * width
        for edges in polygons:
            xs = sorted(x1 + (lat - y1) * (x2 - x1) / (y2 - y1)
                        for (x1, y1), (x2, y2) in edges if (y1 <= lat < y2) or (y2 <= lat < y1))
            for a, b in zip(xs[0::2], xs[1::2]):
                for turn in (-360, 0, 360):   # a ring may pass 180 on either side
                    for col in range(max(0, math.ceil((a + turn + 180) * STEPS)),
                                     min(width, math.ceil((b + turn + 180) * STEPS))):
                        cells[col] = LAND
        cells[-1] = cells[0]   # 180E and 180W are the same meridian
        grid.extend(cells)
    if sys.byteorder == "big":
        grid.byteswap()
    with gzip.GzipFile(path, "wb", mtime=0) as f:   # kept gzip'd; the build unpacks it
        f.write(grid.tobytes())


def main():
    here = os.path.dirname(os.path.abspath(__file__))
    out = sys.argv[2] if len(sys.argv) > 2 else os.path.join(here, "..", "src")
    all_rings = list(rings(load_topojson(sys.argv[1] if len(sys.argv) > 1 else None)))
    write_coast(all_rings, os.path.join(out, "world.110m.coast"))
    write_elevation(all_rings, os.path.join(out, "world.10min.elevation.gz"))
    print(len(all_rings), "rings,", sum(len(p) for _, p in all_rings), "points")


if __name__ == "__main__":
    main()
