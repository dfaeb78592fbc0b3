#!/usr/bin/env bash
# Builds, lays out and starts the tool stick under Mono.
#   bash stick.sh layout DIR       build both programs and the stand-ins, lay out a runnable stick in DIR
#   bash stick.sh start DIR        start Start.exe at the stick's root
#   bash stick.sh verwaltung DIR   start Programme\PStart\Verwaltung.exe
set -e
repo=$(cd "$(dirname "$0")" && pwd)
dir=$(realpath -m "$2")
case $1 in
layout)
  for p in Start/src/Start.vbproj Verwaltung/src/Verwaltung.vbproj stubs/Menue/Menue.vbproj stubs/Ereignisanzeige/Ereignisanzeige.vbproj; do
    dotnet build -c Release -nologo -v q "$repo/$p" >/dev/null
  done
  mkdir -p "$dir" && cp -r "$repo/stick/." "$dir" && find "$dir" -name .gitkeep -delete
  cp "$repo/Start/src/bin/Release/net48/Start.exe" "$dir/"
  cp "$repo"/Verwaltung/src/bin/Release/net48/*.{exe,dll,config} "$dir/Programme/PStart/"
  cp "$repo/stubs/Menue/bin/Release/net48/Start.exe" "$repo/stubs/Ereignisanzeige/bin/Release/net48/Ereignisanzeige.exe" "$dir/Programme/PStart/"
  mkdir -p "$dir/Programme/7-Zip" && cp "$repo/stubs/bin/7z.exe" "$dir/Programme/7-Zip/"
  printf '%s\r\n' "$dir/EigeneDateien" > "$dir/Programme/PStart/Settings/aktuellesEigeneDateienVerzeichnis.txt" ;;
start|verwaltung)
  exe=$dir/Start.exe
  [ "$1" = verwaltung ] && exe=$dir/Programme/PStart/Verwaltung.exe
  cd "$dir" && PATH="$repo/stubs/bin:$PATH" MONO_PATH="$dir/Programme/PStart" MONO_IOMAP=all exec mono "$exe" ;;
*) sed -n '2,5p' "$0"; exit 2 ;;
esac
