#!/usr/bin/env bash
# Builds the stand-in, the 11 parts, the start program and the tests (Receipts.slnx), then runs the VB and C# test
# programs under Mono with LANG=zh_CN.GBK and MONO_IOMAP=all (under xvfb-run when there is no display).
# An argument runs only the tests whose name holds it: ./test.sh FunctionTests
set -u
cd "$(dirname "$0")"
dotnet build Receipts.slnx -nologo -v q -clp:ErrorsOnly || exit 1
export LANG=zh_CN.GBK MONO_IOMAP=all
out="${FT_OUT:-bin/}"
run() { if [ -n "${DISPLAY:-}" ]; then mono "$@"; else xvfb-run -a mono "$@"; fi; }
rc=0
for t in VbTests CsTests; do
  echo "== $t"
  run "$out$t.exe" "$@" || rc=1
done
exit $rc
