#!/usr/bin/env bash
# Runs the discovery test (xunit trait Category=Discovery) where no broadcast can leave the machine:
# two network namespaces joined by a veth pair, the stand-in controller of stubs/ in one
# (10.213.0.2/24), the test runner in the other (10.213.0.1/24); both are deleted at the end.
# Needs root and a build (tests/run.sh or dotnet build EvriVia.slnx). Extra arguments go to
# xunit.console; TESTS_DLL names another test assembly.
set -eu
cd "$(dirname "$0")/.."
N=$$ C=evc$$ S=evs$$
RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
LOG=$(mktemp)
cleanup() {
  if [ -n "${PID:-}" ]; then kill "$PID" 2>/dev/null || true; wait "$PID" 2>/dev/null || true; fi
  ip netns del $C 2>/dev/null || true
  ip netns del $S 2>/dev/null || true
  rm -f "$LOG"
}
trap cleanup EXIT
ip netns add $C
ip netns add $S
ip link add vc$N netns $C type veth peer name vs$N netns $S
ip -n $C addr add 10.213.0.1/24 dev vc$N
ip -n $S addr add 10.213.0.2/24 dev vs$N
for NS in $C $S; do ip -n $NS link set lo up; done
ip -n $C link set vc$N up
ip -n $S link set vs$N up
export MONO_IOMAP=all
ip netns exec $S mono stubs/S320Controller/bin/Debug/S320Controller.exe --address 0.0.0.0 </dev/null >"$LOG" 2>&1 &
PID=$!
for i in $(seq 50); do grep -q "stand-in" "$LOG" && break; sleep 0.2; done
cat "$LOG"
ip netns exec $C timeout 600 xvfb-run -a mono "$RUNNER" "${TESTS_DLL:-tests/bin/Debug/EvriVia.Tests.dll}" -parallel none -trait Category=Discovery "$@"
