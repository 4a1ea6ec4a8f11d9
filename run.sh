#!/bin/sh
# ./run.sh test  installs what is missing, builds the program and its tests and runs the tests.
# ./run.sh start installs what is missing, builds the program and starts it on $DISPLAY, or on an
#                Xvfb of its own where none is set.
# Both ready the stand-in printer first (stubs/printer.sh).
set -e
cd "$(dirname "$0")"
if ! dpkg -s mono-complete xvfb xauth fonts-ipafont >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth fonts-ipafont >/dev/null
fi
sh stubs/printer.sh
case "$1" in
  test)
    xvfb-run -a -s "-screen 0 1600x1200x24" dotnet test tests/Tests.vbproj -nologo -clp:ErrorsOnly ;;
  start)
    dotnet build src/2.vbproj -nologo -v q -clp:ErrorsOnly
    if [ -z "$DISPLAY" ]; then
      exec xvfb-run -a -s "-screen 0 1600x1200x24" mono src/bin/Debug/net48/2.exe
    fi
    exec mono src/bin/Debug/net48/2.exe ;;
  *)
    echo "usage: ./run.sh test | start" >&2
    exit 2 ;;
esac
