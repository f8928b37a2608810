#!/usr/bin/env bash
# Installs what is missing (Debian packages), builds everything and runs all tests under Mono.
set -e
cd "$(dirname "$0")"
need=""
for p in mono-complete libgdiplus xvfb xauth; do dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"; done
if [ -n "$need" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build Teldalor.sln -c Release -nologo -v q
export MONO_IOMAP=all
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
fail=0
for t in tests/*/bin/Release/net48/*.Tests.dll; do
  xvfb-run -a mono "$runner" "$t" -parallel none || fail=1
done
exit $fail
