#!/usr/bin/env bash
# Stand-in for the meter device: builds the simulator and the pty shim, starts the simulator as the
# given model, links /dev/ttyUSB<n> and <workdir>/COM<n> to its pseudo-terminal, removes them on exit.
# Usage: start-meter.sh [-m PROJECT] [-f READINGS] [-n N] [-d WORKDIR] [-s SUBMODEL] [-u USERS]
set -e
here=$(cd "$(dirname "$0")" && pwd)
model=4238 file=$here/sample-readings.txt num=5 sub=1 users=1
work=$here/../../001_Teldalor/src/bin/Release/net48
while getopts m:f:n:d:s:u: o; do
  case $o in m) model=$OPTARG;; f) file=$OPTARG;; n) num=$OPTARG;; d) work=$OPTARG;;
    s) sub=$OPTARG;; u) users=$OPTARG;; *) sed -n 4p "$0"; exit 2;; esac
done
b=$here/build
mkdir -p "$b" "$work"
work=$(cd "$work" && pwd) model=${model#TD}
gcc -O2 -o "$b/metersim" "$here/metersim.c"
gcc -O2 -shared -fPIC -o "$b/ptyshim.so" "$here/ptyshim.c" -ldl
rm -f "$b/pts"
"$b/metersim" "$model" "$file" "$sub" "$users" >"$b/pts" &
pid=$!
for _ in $(seq 50); do [ -s "$b/pts" ] && break; sleep 0.1; done
pts=$(head -1 "$b/pts")
[ -n "$pts" ] || { kill $pid 2>/dev/null; echo "simulator did not start" >&2; exit 1; }
links=$work/COM$num
ln -sfn "$pts" "$links"
if [ -w /dev ]; then ln -sfn "$pts" /dev/ttyUSB$num && links="$links /dev/ttyUSB$num"; fi
trap 'rm -f $links; kill $pid 2>/dev/null; wait $pid 2>/dev/null' EXIT
trap 'exit 0' INT TERM
echo "meter TD$model on COM$num ($links -> $pts)"
echo "program side: cd $work && LD_PRELOAD=$b/ptyshim.so MONO_IOMAP=all mono Teldalor.exe"
wait $pid
