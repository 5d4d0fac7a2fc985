#!/usr/bin/env python3
"""Writes a region-of-influence matrix file from its text: python3 NssMatrix.py <text> <binary>.

The text holds numbers separated by blanks, lines starting with "#" being comments: the type (1 for
single-precision values, else short integers), then the lower triangle of the matrix row by row.
The file written holds, little-endian, the type (2-byte integer), the count of values (4-byte
integer), their sum (single, added in single precision in file order), then the values."""
import struct
import sys

numbers = []
with open(sys.argv[1]) as text:
    for line in text:
        if not line.lstrip().startswith("#"):
            numbers += line.split()
kind = int(numbers[0])
values = numbers[1:]
form = "<f" if kind == 1 else "<h"
body = b""
total = 0.0
for value in values:
    number = float(value) if kind == 1 else int(value)
    packed = struct.pack(form, number)
    body += packed
    total = struct.unpack("<f", struct.pack("<f", total + struct.unpack(form, packed)[0]))[0]
with open(sys.argv[2], "wb") as binary:
    binary.write(struct.pack("<hif", kind, len(values), total) + body)
