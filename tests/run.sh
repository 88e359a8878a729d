#!/usr/bin/env bash
# Builds every part and runs all tests under Mono (with Xvfb for the forms).
set -eu
cd "$(dirname "$0")/.."
dotnet build EvriVia.slnx -nologo -v q
export MONO_IOMAP=all
RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
rc=0
xvfb-run -a mono "$RUNNER" tests/bin/Debug/EvriVia.Tests.dll -parallel none -notrait Category=Discovery -xml tests/bin/results.xml "$@" || rc=$?
python3 -c "import xml.etree.ElementTree as E; a=E.parse('tests/bin/results.xml').getroot().find('assembly'); print('tests: %s passed, %s failed' % (a.get('passed'), int(a.get('failed')) + int(a.get('errors'))))"
exit $rc
