#!/usr/bin/env python3
# Writes the forms' .resx files and the cursors with blank placeholder art (the original art is missing):
# image lists of transparent 16x16 images (an ImageListStreamer in the format Mono reads), blank icons,
# background images, cursors and a silent sound.  Run from the repository root:  python3 tools/blank_resx.py
import base64, struct, zlib

SWF = 'System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089'
SD = 'System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a'

def bmp(w, h, bits, fill):  # BMP file; bfSize holds the header size only, as the image list format has it
    pal = b'\0\0\0\0\xff\xff\xff\0' if bits == 1 else b''
    row = (w * bits + 31) // 32 * 4
    off = 54 + len(pal)
    return (b'BM' + struct.pack('<IHHI', off, 0, 0, off) + struct.pack('<IiiHHIIiiII', 40, w, h, 1, bits, 0, row * h, 0, 0, 0, 0)
            + pal + fill * (row * h))

def rle(data):
    out = bytearray(); i = 0
    while i < len(data):
        n = 1
        while n < 255 and i + n < len(data) and data[i + n] == data[i]: n += 1
        out += bytes((n, data[i])); i += n
    return bytes(out)

def image_stream(count):  # BinaryFormatter form of an ImageListStreamer with count transparent images
    rows = (count + 3) // 4
    head = struct.pack('<2sHHHHHHIH4h', b'IL', 0x101, count, count, 4, 16, 16, 0xFFFFFFFF, 0x19, -1, -1, -1, -1)
    data = b'MSFt' + rle(head + bmp(64, 16 * rows, 24, b'\0') + bmp(64, 16 * rows, 1, b'\xff'))
    s = lambda t: bytes((len(t),)) + t.encode()
    return (b'\0' + struct.pack('<iiii', 1, -1, 1, 0) + b'\x0c' + struct.pack('<i', 2) + s(SWF)
            + b'\x05' + struct.pack('<i', 1) + s('System.Windows.Forms.ImageListStreamer') + struct.pack('<i', 1)
            + s('Data') + b'\x07\x02' + struct.pack('<i', 2) + b'\x09' + struct.pack('<i', 3)
            + b'\x0f' + struct.pack('<ii', 3, len(data)) + b'\x02' + data + b'\x0b')

def icon(cur=False):  # 32x32 1-bit icon or cursor, transparent; a cursor's hot spot is in the middle
    xor = b'\0' * 128
    mask = b'\xff' * 128
    dib = struct.pack('<IiiHHIIiiII', 40, 32, 64, 1, 1, 0, 256, 0, 0, 0, 0) + b'\0\0\0\0\xff\xff\xff\0' + xor + bytes(mask)
    return struct.pack('<HHH', 0, 2 if cur else 1, 1) + struct.pack('<BBBBHHII', 32, 32, 2, 0, 16 if cur else 1, 16 if cur else 1, len(dib), 22) + dib

def png():  # 1x1 transparent PNG
    chunk = lambda t, d: struct.pack('>I', len(d)) + t + d + struct.pack('>I', zlib.crc32(t + d))
    return (b'\x89PNG\r\n\x1a\n' + chunk(b'IHDR', struct.pack('>IIBBBBB', 1, 1, 8, 6, 0, 0, 0))
            + chunk(b'IDAT', zlib.compress(b'\0\0\0\0\0')) + chunk(b'IEND', b''))

def wav():  # silent 8-bit mono sound, a tenth of a second
    pcm = b'\x80' * 800
    return b'RIFF' + struct.pack('<I', 36 + len(pcm)) + b'WAVEfmt ' + struct.pack('<IHHIIHH', 16, 1, 1, 8000, 8000, 1, 8) + b'data' + struct.pack('<I', len(pcm)) + pcm

def entry(kind, name, arg=None):
    if kind == 'list':
        return ('  <data name="%s" mimetype="application/x-microsoft.net.object.binary.base64" type="System.Windows.Forms.ImageListStreamer, %s">\n'
                '    <value>%s</value>\n  </data>\n' % (name, SWF, base64.b64encode(image_stream(arg)).decode()))
    if kind == 'file':
        return '  <data name="%s" type="System.Resources.ResXFileRef, %s">\n    <value>%s;System.IO.MemoryStream, mscorlib, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</value>\n  </data>\n' % (name, SWF, arg)
    data, t = (icon(), 'Icon') if kind == 'icon' else (png(), 'Bitmap')
    return ('  <data name="%s" type="System.Drawing.%s, %s" mimetype="application/x-microsoft.net.object.bytearray.base64">\n'
            '    <value>%s</value>\n  </data>\n' % (name, t, SD, base64.b64encode(data).decode()))

def resx(path, *entries):
    with open(path, 'w', newline='\r\n') as f:
        f.write('<?xml version="1.0" encoding="utf-8"?>\n<root>\n'
                '  <resheader name="resmimetype">\n    <value>text/microsoft-resx</value>\n  </resheader>\n'
                '  <resheader name="version">\n    <value>2.0</value>\n  </resheader>\n'
                '  <resheader name="reader">\n    <value>System.Resources.ResXResourceReader, %s</value>\n  </resheader>\n'
                '  <resheader name="writer">\n    <value>System.Resources.ResXResourceWriter, %s</value>\n  </resheader>\n' % (SWF, SWF)
                + ''.join(entry(*e) for e in entries) + '</root>\n')

def write(path, data):
    with open(path, 'wb') as f: f.write(data)

P2, P5, P4, P1 = '002_MiveNexUtilities/src/', '005_MiveNexImageTools/src/', '004_MiveNexFractalTools/src/', '001_MiveNexFractalApplication/src/'
resx(P2 + 'RecordSelector.resx', ('list', 'ilsButton.ImageStream', 6))
for c in ('ColorBrowser', 1, 'ilsButtons'), ('GradientEditor', 13, 'ilsToolbar'):
    resx(P5 + c[0] + '.resx', ('list', c[2] + '.ImageStream', c[1]))
for c, n in (('ClassicControllerArrayEditor', 9), ('ClassicEditor', 9), ('GradientListControl', 12), ('OrbitTrapArrayEditor', 9),
             ('OrbitTrapControllerArrayEditor', 9), ('OrbitalControllerArrayEditor', 9), ('TextureListControl', 11), ('TransformationArrayEditor', 9)):
    resx(P4 + c + '.resx', ('list', 'ilsToolbar.ImageStream', n))
for c, n in ('FractalGenerator', 20), ('FractalPreview', 8):
    resx(P1 + c + '.resx', ('list', 'ilsToolbar.ImageStream', n), ('image', 'picFractal.BackgroundImage'), ('icon', '$this.Icon'))
resx(P1 + 'FractalPropertiesEditor.resx', ('list', 'ilsTreeview.ImageStream', 2), ('list', 'ilsToolbar.ImageStream', 6), ('icon', '$this.Icon'))
for c, n in ('GradientBrowser', 13), ('MacroEditor', 14), ('ObjectBrowser', 18):
    resx(P1 + c + '.resx', ('list', 'ilsToolbar.ImageStream', n), ('icon', '$this.Icon'))
for c in 'FractalDebug', 'FractalInformation', 'FractalDataInformation', 'RegisterProduct':
    resx(P1 + c + '.resx', ('icon', '$this.Icon'))
resx(P1 + 'AboutDialog.resx', ('image', '$this.BackgroundImage'))
resx(P1 + 'GenerateImageSet.resx')
resx(P1 + 'GenerateScaledImage.resx')
resx(P1 + 'My/Resources/Resources.resx', ('file', 'CHIMES', 'CHIMES.wav'))
write(P1 + 'My/Resources/CHIMES.wav', wav())
for c in 'HourglassArrow', 'cross_rm':
    write(P1 + c + '.cur', icon(True))
for i in range(1, 5):
    write(P5 + 'Rotate%d.cur' % i, icon(True))
