#!/usr/bin/env python3
"""The caliper stand-in in its PTL-list mode, on the device end of the line (caliper.sh ptl ...).

"#" is answered "@"; then the list comes as bytes up to "!": a 29-byte header (two-digit count,
a space, the list name in 20, five spaces, "L") and 61 records of 29 bytes, the first <count> of
them filled (PTL code 3, type 2, short name 3, name 20, a space), the rest blank. A list that holds
is kept in the memory folder as <name>.ptl and answered "Y", any other "N". The caliper's
character set is code page 437 (Lista sends ä as 0x84, Ö as 0x99 and so on).
"""
import os
import re
import sys
import tty

RECORD = 29
RECORDS = 61


def holds(data):
    header = re.fullmatch(rb'(\d\d) (.{20}) {5}L', data[:RECORD], re.S)
    body = data[RECORD:]
    if not header or len(body) != RECORDS * RECORD:
        return None
    count = int(header.group(1))
    for i in range(RECORDS):
        record = body[i * RECORD:(i + 1) * RECORD]
        filled = record[3:5].strip() and record[8:28].strip() and record[28:] == b' '
        if bool(filled) != (i < count) or (i >= count and record.strip()):
            return None
    return header.group(2).decode('cp437').strip() or 'ptl'


def main(device, memory):
    line = os.open(device, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(line)
    data = None
    while True:
        byte = os.read(line, 1)
        if not byte:
            continue
        if data is None:
            if byte == b'#':
                os.write(line, b'@')
                data = b''
        elif byte == b'!':
            name = holds(data)
            if name:
                with open(os.path.join(memory, name + '.ptl'), 'wb') as kept:
                    kept.write(data)
            os.write(line, b'Y' if name else b'N')
            data = None
        else:
            data += byte


if __name__ == '__main__':
    main(sys.argv[1], sys.argv[2])
