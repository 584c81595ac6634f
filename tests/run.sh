#!/usr/bin/env bash
# Builds the three programs, the stand-ins and the tests, and runs every test under Mono and
# Xvfb (after bash .ci/install). Ends with the line "N passed, N failed".
cd "$(dirname "$0")/.." || exit 2
export MONO_IOMAP=all LANG=C.UTF-8
dotnet build tests/Testes.vbproj -v q -nologo || exit 1
rm -f tests/bin/resultado.xml
xvfb-run -a mono tests/bin/xunit.console.exe tests/bin/Testes.dll -noappdomain -parallel none -xml tests/bin/resultado.xml "$@"
code=$?
total=$(grep -o '<assembly [^>]*' tests/bin/resultado.xml | grep -o ' total="[0-9]*"' | grep -o '[0-9]*')
failed=$(grep -o '<assembly [^>]*' tests/bin/resultado.xml | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
echo "$((total - failed)) passed, ${failed:-0} failed"
exit $code
