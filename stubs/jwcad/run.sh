#!/usr/bin/env bash
# Stand-in for the Jw_cad side of an external command, which can't be had here: it lays a
# jwc_temp.txt of the kind Jw_cad writes (and 001's data files) in a new working folder, runs
# the program there, and prints the rewritten jwc_temp.txt that Jw_cad would read back and draw.
# Usage: run.sh 001|002 [jwc_temp.txt]
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
case "$1" in
  001) exe=$root/001_WindowsAppJwwJibanmen/src/bin/Debug/net48/WindowsAppJwwJibanmen.exe ;;
  002) exe=$root/002_WindowsAppJwwJibanmenSum/src/bin/Debug/net48/WindowsAppJwwJibanmenSum.exe ;;
  *) echo "usage: $0 001|002 [jwc_temp.txt]" >&2; exit 2 ;;
esac
sample=$(realpath "${2:-$root/stubs/jwcad/jwc_temp_$1.txt}")
work=$(mktemp -d)
cp "$sample" "$work/jwc_temp.txt"
if [ "$1" = 001 ]; then cp "$root"/001_WindowsAppJwwJibanmen/src/*.ini "$work"/; fi
cd "$work"
echo "working folder: $work"
MONO_IOMAP=all mono "$exe"
cat jwc_temp.txt
