#!/bin/bash
# Starts the updater: builds it and its stand-ins, lays out the working folder work/app (when
# it is missing; it is reused otherwise) and the update folder work/update, serves that folder on
# http://127.0.0.1:8765/ while the updater runs, and runs it in work/app.
# Usage: bash start.sh [opciones]   (0, the shipped value, updates; another shows the buttons)
set -e
cd "$(dirname "$0")"
opciones=${1:-0}
bin=bin/Debug/net48 app=work/app update=work/update
for p in src/UpdaterUsos.vbproj stubs/rar/rar.vbproj stubs/Usos/Usos.vbproj; do dotnet build -nologo -v q "$p" >/dev/null; done
if [ ! -d $app ]; then
  mkdir -p $app/C:/USOS $update
  cp src/$bin/* stubs/rar/$bin/rar.exe $app/
  # the installed copies of the program, a day older than the package
  cp stubs/Usos/$bin/Usos.exe $app/Usos.exe
  touch -d '-1 day' $app/Usos.exe
  cp -p $app/Usos.exe $app/C:/USOS/Usos.exe
  ln -s C:/USOS/Usos.exe "$app/C:\\USOS\\Usos.exe"
  # the package: a zip of the program, stored with its time and mode
  cp stubs/Usos/$bin/Usos.exe $update/
  (cd $update && python3 -m zipfile -c usos.rar Usos.exe && rm Usos.exe)
  sqlite3 $app/usos.db < src/esquema.sql
  sqlite3 $app/usos.db ".parameter set @fecha $(date -r $update/usos.rar +%Y%m%d%H%M)" "insert into version (fecha) values (@fecha)"
fi
for c in $app/configUsos.txt $update/configUsos.txt; do
  sed "/^configUsos.txt\$/{n;s/.*/$opciones/}" src/configUsos.txt > $c
done
python3 -m http.server -b 127.0.0.1 -d $update 8765 >/dev/null 2>&1 &
trap "kill $!" EXIT
sleep 1
cd $app
if [ -n "$DISPLAY" ]; then mono UpdaterUsos.exe; else xvfb-run -a mono UpdaterUsos.exe; fi
