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
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
fail=0 total=0 bad=0
for t in tests/*/bin/Release/net48/*.Tests.dll; do
  xvfb-run -a mono "$runner" "$t" -parallel none | tee /tmp/xunit-$$.log || fail=1
  set -- $(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' /tmp/xunit-$$.log) 0 0 0
  total=$((total + $1)); bad=$((bad + $2 + $3))
done
rm -f /tmp/xunit-$$.log
echo "$((total - bad)) passed, $bad failed"
exit $fail
