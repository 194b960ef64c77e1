#!/usr/bin/python3
"""STAND-IN for a Digi DS-980 scale on a serial port (a device, which cannot be had here).

Opens a pseudo-terminal, links its port to --link (and prints that name), and speaks the
protocol leePesoDigi.lee() uses: ENQ (0x05) is answered with ACK (0x06); DC1 (0x11) with a
10-character frame: the status byte, two spaces, the weight in five digits (characters 4 to 8),
CR and LF. --state sets the scale's state: stable (status 0x02), idle (0x00), uninit (0x15),
noack (ENQ is answered with NAK, 0x15) or short (a 7-character frame). Mono's SerialPort needs the
LD_PRELOAD helper ptyioctl.c to open the port.
"""
import argparse
import os
import pty
import signal
import sys
import tty

STATUS = {"stable": 0x02, "idle": 0x00, "uninit": 0x15, "noack": 0x02, "short": 0x02}

ap = argparse.ArgumentParser(description=__doc__.splitlines()[0])
ap.add_argument("--link", default="/tmp/ttyDIGI", help="path of the port (a symbolic link)")
ap.add_argument("--weight", type=int, default=1250, help="weight shown, 0 to 99999")
ap.add_argument("--state", choices=sorted(STATUS), default="stable")
args = ap.parse_args()

master, slave = pty.openpty()
tty.setraw(slave)
if os.path.lexists(args.link):
    os.remove(args.link)
os.symlink(os.ttyname(slave), args.link)
signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
print(args.link, flush=True)
try:
    while True:
        for byte in os.read(master, 64):
            if byte == 0x05:
                os.write(master, b"\x15" if args.state == "noack" else b"\x06")
            elif byte == 0x11:
                frame = bytes([STATUS[args.state]]) + b"  " + b"%05d" % args.weight + b"\r\n"
                os.write(master, frame[:7] if args.state == "short" else frame)
finally:
    if os.path.islink(args.link):
        os.remove(args.link)
