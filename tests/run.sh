#!/usr/bin/env bash
# Builds every part and runs all tests under Mono (with Xvfb for the forms); as root, the
# discovery tests then run inside network namespaces (tests/netns.sh, and one with no interface).
set -eu
cd "$(dirname "$0")/.."
dotnet build EvriVia.slnx -nologo -v q
export MONO_IOMAP=all
RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
rc=0
rm -f tests/bin/results*.xml
timeout 1200 xvfb-run -a mono "$RUNNER" tests/bin/Debug/EvriVia.Tests.dll -parallel none -notrait Category=Discovery -notrait Category=NoInterface -xml tests/bin/results.xml "$@" || rc=$?
if [ $# -eq 0 ] && [ "$(id -u)" = 0 ] && command -v ip >/dev/null; then
  bash tests/netns.sh -xml tests/bin/results-netns.xml || rc=$?
  # A namespace of its own holds nothing but its loopback: discovery there has no interface.
  ip netns add evlo$$
  ip netns exec evlo$$ timeout 600 mono "$RUNNER" tests/bin/Debug/EvriVia.Tests.dll -parallel none -trait Category=NoInterface -xml tests/bin/results-lo.xml || rc=$?
  ip netns del evlo$$
else
  echo "discovery tests skipped: they need root and ip (network namespaces)"
fi
python3 -c "
import glob, xml.etree.ElementTree as E
p = f = 0
for n in glob.glob('tests/bin/results*.xml'):
    a = E.parse(n).getroot().find('assembly'); p += int(a.get('passed')); f += int(a.get('failed')) + int(a.get('errors'))
print('tests: %d passed, %d failed' % (p, f))"
exit $rc
