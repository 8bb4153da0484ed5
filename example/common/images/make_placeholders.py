#!/usr/bin/env python3
"""Writes the drawing template images of the example site as placeholders.

The drawing code (src/Core/Engineering/DrawingHelper*.vb, and the older sheet in src/AppHelper.vb)
loads template PNGs from ~/common/images/templates_new/ and ~/common/images/templates/; the real
artwork is not in the repository. Each placeholder is a blank (transparent) image of a plausible
size (pixels at 300 px/in), since the layout the code computes depends on the sizes.

The names are those the code builds for the example configurations (the tests' assemblies and a
few common variants), listed in placeholders.txt beside this script: one "path WIDTHxHEIGHT" a
line, the path relative to this folder. Usage: python3 make_placeholders.py
"""
import os
import struct
import zlib

HERE = os.path.dirname(os.path.abspath(__file__))
CLEAR = (0, 0, 0, 0)


def png(width, height):
    rows = []
    for y in range(height):
        row = bytearray([0])  # filter: none
        row += bytes(CLEAR) * width
        rows.append(bytes(row))

    def chunk(kind, data):
        body = kind + data
        return struct.pack(">I", len(data)) + body + struct.pack(">I", zlib.crc32(body) & 0xFFFFFFFF)

    header = struct.pack(">IIBBBBB", width, height, 8, 6, 0, 0, 0)  # 8-bit RGBA
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", header)
            + chunk(b"IDAT", zlib.compress(b"".join(rows), 9)) + chunk(b"IEND", b""))


def main():
    count = 0
    with open(os.path.join(HERE, "placeholders.txt")) as names:
        for line in names:
            line = line.split("#", 1)[0].strip()
            if not line:
                continue
            path, size = line.rsplit(None, 1)
            width, height = (int(v) for v in size.lower().split("x"))
            target = os.path.join(HERE, path)
            os.makedirs(os.path.dirname(target), exist_ok=True)
            with open(target, "wb") as f:
                f.write(png(width, height))
            count += 1
    print(f"{count} placeholder images written under {HERE}")


if __name__ == "__main__":
    main()
