#!/bin/sh
# Stand-in for the traced CAD program's event registration script (acad-etw.bat beside its executable),
# for part 022: /register installs the program's event provider from acad-etw.man beside it through
# wevtutil (the stand-in wevtutil.exe on the PATH, run by mono), /unregister removes it.
here=$(dirname "$0")
case "$1" in
  /register) exec mono "$(command -v wevtutil.exe)" im "$here/acad-etw.man" ;;
  /unregister) exec mono "$(command -v wevtutil.exe)" um "$here/acad-etw.man" ;;
  *) echo "usage: acad-etw.bat /register | /unregister" >&2; exit 87 ;;
esac
