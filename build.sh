#!/usr/bin/env bash
# Builds both programs, their stand-ins and their tests; "./build.sh test" then runs all tests
# under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"

tests=(001_MortgageCalc/tests/MortgageCalc.Tests.vbproj 002_YATM/tests/YaTM.Tests.csproj)

for project in "${tests[@]}"; do
  dotnet build -nologo -v q "$project"
done

[ "${1:-}" = test ] || exit 0
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
status=0
log=$(mktemp)
# -noappdomain: Mono, unloading a test domain, can abort its timer thread in the middle of a sort
# and then hang for good after the tests have finished; in the runner's own domain nothing is unloaded.
for project in "${tests[@]}"; do
  dll="$(dirname "$project")/bin/Debug/net48/$(basename "${project%.*}").dll"
  xvfb-run -a -s "-screen 0 800x600x24" mono "$runner" "$dll" -noshadow -noappdomain | tee -a "$log" || status=1
done
# one closing line for all the runs
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$log" |
  awk '{ total += $1; failed += $2 + $3 } END { print total - failed " passed, " failed " failed" }'
rm -f "$log"
exit $status
