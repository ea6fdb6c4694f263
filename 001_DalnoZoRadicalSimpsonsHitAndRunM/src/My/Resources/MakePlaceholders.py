# Writes the placeholder images Resources.resx names: blank (transparent) PNGs _16 to _256 and a 16x16 Launcher.ico.
import struct, zlib

def png(size):
    raw = b''.join(b'\0' + b'\0\0\0\0' * size for _ in range(size))
    def chunk(kind, data):
        return struct.pack('>I', len(data)) + kind + data + struct.pack('>I', zlib.crc32(kind + data) & 0xffffffff)
    return b'\x89PNG\r\n\x1a\n' + chunk(b'IHDR', struct.pack('>IIBBBBB', size, size, 8, 6, 0, 0, 0)) + chunk(b'IDAT', zlib.compress(raw)) + chunk(b'IEND', b'')

for size in (16, 24, 32, 48, 64, 256):
    open('_%d.png' % size, 'wb').write(png(size))

# A 32-bit icon: BITMAPINFOHEADER (height doubled for the AND mask), transparent pixels, an empty AND mask.
pixels = b'\0' * (16 * 16 * 4)
mask = b'\0' * (4 * 16)
image = struct.pack('<IiiHHIIiiII', 40, 16, 32, 1, 32, 0, len(pixels) + len(mask), 0, 0, 0, 0) + pixels + mask
open('Launcher.ico', 'wb').write(struct.pack('<HHH', 0, 1, 1) + struct.pack('<BBBBHHII', 16, 16, 0, 0, 1, 32, len(image), 22) + image)
