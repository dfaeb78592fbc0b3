#!/usr/bin/env bash
# Stand-in for the update server: fills DIR with what the programs fetch (the update versions, the list
# of downloadable programs, one zip per listed program but XamppTest.zip, allgemein.zip, verwaltung.zip
# with the built Verwaltung.exe, start.zip with the built Start.exe at its top) and serves DIR
# over HTTP on 127.0.0.1:PORT with Python's http.server. With STICK, it points that stick at this server
# (Programme\PStart\Settings\UpdateControlURL.txt). Run `bash stick.sh layout` first: it builds the programs.
#   bash stubs/update-server.sh DIR PORT [STICK]
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "$1"
cd "$1"
printf '20261201\r\n' > installupdate.txt
printf '1.1\r\n' | tee startupdate.txt verwaltungupdate.txt allgemeinupdate.txt > /dev/null
printf '%s\r\n' '001**Programmierung**3**BlueJ**5.4.1**20240315**BlueJ**BlueJ.zip**Java**' \
  '002**Programmierung**37**Java**17.0.2**20240110**Java**Java.zip****Neu' \
  '003**Editoren**21**Notepad++**8.6.4**20241105**NotepadPP**NotepadPP.zip****' \
  '004**Datenbanken**9**Xampp Test**1.0**20230101**XamppTest**XamppTest.zip****' > downloadbareprogramme.txt
python3 - "$repo" <<'PY'
import struct, sys, zipfile
repo = sys.argv[1]
ico = struct.pack('<HHHBBBBHHII', 0, 1, 1, 16, 16, 0, 0, 1, 32, 1128, 22) \
    + struct.pack('<IiiHHIIiiII', 40, 16, 32, 1, 32, 0, 1024, 0, 0, 0, 0) + b'\xff' * 1024 + bytes(64)
def pack(name, files):
    with zipfile.ZipFile(name, 'w') as z:
        for arc, data in files.items():
            z.writestr(arc, data)
for folder in ('BlueJ', 'Java', 'NotepadPP'):
    pack(folder + '.zip', {folder + '/' + folder + '.txt': folder + '\r\n', folder + '/' + folder + '.ico': ico})
pack('allgemein.zip', {'Hilfe_und_Dokumentation/Hinweise.txt': 'Hinweise zum Informatikstick\r\n'})
pack('verwaltung.zip', {'Verwaltung.exe': open(repo + '/Verwaltung/src/bin/Release/net48/Verwaltung.exe', 'rb').read()})
pack('start.zip', {'Start.exe': open(repo + '/Start/src/bin/Release/net48/Start.exe', 'rb').read()})
PY
[ -z "$3" ] || printf 'http://127.0.0.1:%s\r\n' "$2" > "$3/Programme/PStart/Settings/UpdateControlURL.txt"
exec python3 -m http.server "$2" --bind 127.0.0.1
