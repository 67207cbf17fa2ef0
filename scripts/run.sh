#!/usr/bin/env bash
# Installs what this machine lacks, starts MariaDB and RabbitMQ where they aren't running, builds
# both parts and lays out the shared working folder work/. Then:
#   run.sh test       runs all the tests under Xvfb
#   run.sh enhancer   starts the enhancer in work/
#   run.sh ocr        starts the OCR in work/
#   run.sh workdir D  only lays out the working folder D (the tests make their own so)
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
deps=$top/.deps
enhancer=$top/001_proImgEnhancer/src/bin/Debug/net48
ocr=$top/002_TesseractOCR/src/Tesseract_OCR/bin/Debug/net48

install() {
  local p missing=()
  for p in mono-complete libgdiplus xvfb xauth libtesseract5 mariadb-server rabbitmq-server; do
    dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p")
  done
  if [ ${#missing[@]} -gt 0 ]; then
    apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
  fi
  # English data with the legacy engine's components, which Debian's tesseract-ocr-eng lacks.
  if [ ! -f "$deps/tessdata/eng.traineddata" ]; then
    mkdir -p "$deps/tessdata"
    (cd "$deps" && npm pack -q @tesseract.js-data/eng@1.0.0 && tar -xzf tesseract.js-data-eng-1.0.0.tgz)
    gunzip -c "$deps/package/4.0.0/eng.traineddata.gz" > "$deps/tessdata/part"
    mv "$deps/tessdata/part" "$deps/tessdata/eng.traineddata"
  fi
}

services() {
  if ! mysqladmin ping >/dev/null 2>&1; then
    (mysqld_safe >/dev/null 2>&1 &)
    for _ in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
  fi
  # The code's login: root on localhost with the password that DBClassLocal names.
  local pw
  pw=$(grep -o 'password=[^;]*' "$top/002_TesseractOCR/src/Tesseract_OCR/DBClassLocal.cs" | cut -d= -f2)
  mysql -e "ALTER USER root@localhost IDENTIFIED VIA mysql_native_password USING PASSWORD('$pw') OR unix_socket;"
  mysql < "$top/002_TesseractOCR/src/infinite.sql"
  if ! rabbitmqctl -q status >/dev/null 2>&1; then
    (rabbitmq-server >/dev/null 2>&1 &)
    for _ in $(seq 60); do rabbitmqctl -q await_startup >/dev/null 2>&1 && break; sleep 2; done
  fi
}

build() {
  dotnet build -nologo -v q -clp:ErrorsOnly "$top/001_proImgEnhancer/Tests"
  dotnet build -nologo -v q -clp:ErrorsOnly "$top/002_TesseractOCR/Tests"
}

# The folders that the code's paths name, relative to the working folder, the tessdata folder of
# each of the OCR's three engine paths, and the enhancer where SelectRecipe starts it.
workdir() {
  local w=$1 t
  mkdir -p "$w"/C:/Infinite/{RawAlarm,Alarm,Alarm1,Alarm2} "$w/alarm" "$w/C:/ProgramData/MyInf/all/en2"
  [ -f "$w/system.ini" ] || cp "$top/001_proImgEnhancer/src/system.ini" "$w/"
  for t in tessdata C:/ProgramData/MyInf/tessdata C:/ProgramData/MyInf/all/reg2/tessdata; do
    mkdir -p "$w/$t" && ln -sf "$deps/tessdata/eng.traineddata" "$w/$t/"
  done
  cp -r "$enhancer/." "$w/C:/ProgramData/MyInf/all/en2/"
}

# Windows Forms needs a display: Xvfb where there is none, kept until every program started under
# it has ended (the enhancer that the OCR starts too): they all hold the pipe to cat open till then.
display() {
  if [ -n "${DISPLAY:-}" ]; then "$@"; else xvfb-run -a bash -o pipefail -c '"$@" | cat' bash "$@"; fi
}

case "${1:-}" in
  workdir) workdir "$2"; exit ;;
  test|enhancer|ocr) install; services; build; workdir "$top/work" ;;
  *) echo "usage: $0 test|enhancer|ocr|workdir DIR" >&2; exit 2 ;;
esac
cd "$top/work"
case "$1" in
  test) display mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    "$top/001_proImgEnhancer/Tests/bin/Debug/net48/proImgEnhancer.Tests.dll" \
    "$top/002_TesseractOCR/Tests/bin/Debug/net48/Tesseract_OCR.Tests.exe" -noshadow ;;
  enhancer) display mono "$enhancer/proImgEnhancer.exe" ;;
  ocr) display mono "$ocr/Tesseract_OCR.exe" ;;
esac
