#!/usr/bin/env python3
# Seeds the S3 stand-in (moto server) that stands for the public download bucket: bucket lanralor-public
# with small text stand-in packages (the .exe ones are setup_stub.cs compiled by mcs, so Mono can run them),
# each with a sibling .md5 object (hex MD5), and the Acme OEM files.
# --local DIR: instead writes the same files flat into DIR (the installer's local-folder mode).
import argparse, hashlib, os, struct, subprocess, tempfile, zlib

RELEASE = ["upgradesvc2.msi", "winservice.msi", "indexer.msi", "CasaKnxSvc.msi", "CasaDev.msi", "Bonjour.msi",
           "Bonjour64.msi", "webservice.msi", "webservicex64.msi", "casawebapp.msi", "LanraLorX.msi",
           "CasaSetup.msi", "CasaSetup64.msi"]
SHARED = ["vcredist_x86.exe", "vcredist_x86_2010.exe", "vcredist_x86_2022.exe", "Splashtop.exe",
          "NDP48-x86-x64-ALLOS-ENU.exe", "NDP472-KB4054530-x86-x64-AllOS-ENU.exe"]
OEM_XML = (b'<?xml version="1.0" encoding="utf-8"?>\n<configuration><appSettings>'
           b'<add key="OemVendor" value="Acme"/><add key="OemTitle" value="Acme Home"/>'
           b'</appSettings></configuration>\n')


def png():
    # 1x1 grey PNG; also used for the .jpg placeholder (image loaders sniff the content, not the name)
    def chunk(kind, data):
        return struct.pack(">I", len(data)) + kind + data + struct.pack(">I", zlib.crc32(kind + data))
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", 1, 1, 8, 0, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(b"\x00\x80")) + chunk(b"IEND", b""))


def setup_exe():
    here = os.path.dirname(os.path.abspath(__file__))
    out = os.path.join(tempfile.mkdtemp(), "setup.exe")
    subprocess.run(["mcs", "-nologo", "-out:" + out, os.path.join(here, "setup_stub.cs")], check=True)
    with open(out, "rb") as f:
        return f.read()


def files():
    """(key, bytes, with_md5) for every object."""
    out = [("applications/release5/" + n, b"stand-in package " + n.encode(), True) for n in RELEASE]
    exe = setup_exe()
    out += [("applications/shared/" + n, exe, True) for n in SHARED]
    out.append(("oem/Acme/OEM.xml", OEM_XML, False))
    out += [("oem/Acme/" + n, png(), False) for n in ("Acme_Watermark.png", "Acme_Logo.png", "Acme_Background.jpg")]
    return out


def main():
    p = argparse.ArgumentParser()
    p.add_argument("--endpoint", default="http://127.0.0.1:4566")
    p.add_argument("--local", metavar="DIR")
    a = p.parse_args()
    if a.local:
        os.makedirs(a.local, exist_ok=True)
        for key, data, _ in files():
            with open(os.path.join(a.local, key.rsplit("/", 1)[1]), "wb") as f:
                f.write(data)
        return
    import boto3
    s3 = boto3.client("s3", endpoint_url=a.endpoint, region_name="us-east-1",
                      aws_access_key_id="test", aws_secret_access_key="test")
    try:
        s3.create_bucket(Bucket="lanralor-public")
    except s3.exceptions.BucketAlreadyOwnedByYou:
        pass
    for key, data, with_md5 in files():
        s3.put_object(Bucket="lanralor-public", Key=key, Body=data)
        if with_md5:
            s3.put_object(Bucket="lanralor-public", Key=os.path.splitext(key)[0] + ".md5",
                          Body=hashlib.md5(data).hexdigest().encode())


if __name__ == "__main__":
    main()
