#!/usr/bin/env python3
"""Stand-in for the PIC sensor board of 001_PICSerialComm.

It makes a virtual serial port with socat, linked at $PICBOARD_PORT (default /dev/ttyUSB0, a name
that SerialPort.GetPortNames lists), and sends frames on it as the board does: 0x73, the 64 values
as little-endian 16-bit, sensor 0 emitters 0-7 first, then sensor 1 and so on, then 0x66, every
$PICBOARD_INTERVAL seconds (default 0.1). The values start at 0; each line of 64 numbers on standard
input sets the values of the frames after it.
"""
import os
import struct
import subprocess
import sys
import threading
import time

port = os.environ.get("PICBOARD_PORT", "/dev/ttyUSB0")
interval = float(os.environ.get("PICBOARD_INTERVAL", "0.1"))
values = [0] * 64
device = subprocess.Popen(["socat", "-u", "STDIN", f"PTY,link={port},raw,echo=0"], stdin=subprocess.PIPE)


def send():
    while device.poll() is None:
        device.stdin.write(b"\x73" + struct.pack("<64H", *values) + b"\x66")
        device.stdin.flush()
        time.sleep(interval)


threading.Thread(target=send, daemon=True).start()
print(f"picboard: frames on {port}; type 64 values (0-65535) a line to change them", file=sys.stderr)
for line in sys.stdin:
    numbers = line.split()
    if len(numbers) == 64 and all(n.isdigit() and int(n) < 65536 for n in numbers):
        values = [int(n) for n in numbers]
    else:
        print("picboard: a line takes 64 numbers from 0 to 65535", file=sys.stderr)
device.terminate()
