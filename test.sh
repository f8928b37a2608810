#!/usr/bin/env bash
# Installs what is missing (Debian packages), builds everything and runs all tests under Mono.
set -eo pipefail
cd "$(dirname "$0")"
need=""
for p in mono-complete libgdiplus xvfb xauth; do dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"; done
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build Teldalor.sln -c Release -nologo -v q
export MONO_IOMAP=all
mkdir -p stubs/MeterSimulator/build && gcc -O2 -shared -fPIC -o stubs/MeterSimulator/build/ptyshim.so stubs/MeterSimulator/ptyshim.c -ldl
export LD_PRELOAD=$PWD/stubs/MeterSimulator/build/ptyshim.so  # lets Mono's serial port open the meter stand-in's pty
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
fail=0 total=0 bad=0 log=$(mktemp)
for t in tests/*/bin/Release/net48/*.Tests.dll; do
  rc=0; timeout -k 10 900 xvfb-run -a mono "$runner" "$t" -parallel none -verbose > "$log" 2>&1 || rc=$?
  grep -v '\[STARTING\]\|\[FINISHED\]' "$log" || true
  n=$(grep -c '\[FINISHED\]' "$log" || true); f=$(grep -c '\[FAIL\]' "$log" || true)
  total=$((total + n)); bad=$((bad + f))
  # Now and then libgdiplus frees a font twice while the runner unloads the tests' AppDomain, after
  # every test has reported: such a run is judged by what its tests reported.
  if [ "$f" -ne 0 ] || { [ "$rc" -ne 0 ] && ! grep -q "Finished: " "$log"; }; then fail=1; fi
done
rm -f "$log"
echo "$((total - bad)) passed, $bad failed"
exit $fail
