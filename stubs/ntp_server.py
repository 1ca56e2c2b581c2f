#!/usr/bin/env python3
# Stand-in for the NTP server the installer's time check asks (SNTP over UDP). Answers each request with
# this machine's clock plus an offset in seconds: --offset at start, or the number in $STUBS_RUN/ntp_offset
# when that file exists (read at each request), so the "PC clock is off" case can be shown.
import argparse, os, socket, struct, time

NTP_EPOCH = 2208988800  # seconds from 1900-01-01 to 1970-01-01


def offset(default):
    path = os.path.join(os.environ.get("STUBS_RUN", os.path.join(os.path.dirname(os.path.abspath(__file__)), "run")), "ntp_offset")
    try:
        with open(path) as f:
            return float(f.read().strip())
    except (OSError, ValueError):
        return default


def timestamp(t):
    seconds = int(t) + NTP_EPOCH
    return struct.pack(">II", seconds & 0xFFFFFFFF, int((t % 1) * 2**32) & 0xFFFFFFFF)


def main():
    p = argparse.ArgumentParser()
    p.add_argument("--host", default="127.0.0.1")
    p.add_argument("--port", type=int, default=123)
    p.add_argument("--offset", type=float, default=0.0)
    a = p.parse_args()
    sock = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    sock.bind((a.host, a.port))
    while True:
        data, peer = sock.recvfrom(512)
        if len(data) < 48:
            continue
        now = timestamp(time.time() + offset(a.offset))
        # LI 0, version 3, mode 4 (server), stratum 1; originate = client's transmit time
        reply = struct.pack(">BBbb", 0x1C, 1, 6, -20) + b"\0" * 8 + b"LOCL" + now + data[40:48] + now + now
        sock.sendto(reply, peer)


if __name__ == "__main__":
    main()
