#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono.
set -uo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh || exit 1
dotnet build EvtaRioServer.slnx -nologo -v q -clp:ErrorsOnly || exit 1

bash scripts/standin.sh >/dev/null || exit 1

runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
export MONO_REGISTRY_PATH=$(mktemp -d)
export MONO_IOMAP=all
passed=0; failed=0; status=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  # A test project with its own App.config runs in an app domain that reads it; the others run
  # in the runner's domain, where the entry assembly is the runner (DALogReport names its file so).
  [ -f "$(dirname "$dll")/../../App.config" ] && domain= || domain=-noappdomain
  out=$(xvfb-run -a mono "$runner" "$dll" -parallel none $domain 2>&1); rc=$?
  echo "$out"
  total=$(grep -oP 'Total: \K[0-9]+' <<<"$out" | tail -1); bad=$(grep -oP 'Failed: \K[0-9]+' <<<"$out" | tail -1)
  errors=$(grep -oP 'Errors: \K[0-9]+' <<<"$out" | tail -1)
  passed=$((passed + ${total:-0} - ${bad:-0})); failed=$((failed + ${bad:-0} + ${errors:-0}))
  [ $rc -eq 0 ] || status=1
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ] || status=1
exit $status
