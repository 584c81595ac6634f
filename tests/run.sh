#!/usr/bin/env bash
# Builds the three programs, the stand-ins and the tests, and runs every test under Mono and
# Xvfb (after bash .ci/install). Ends with the line "N passed, N failed".
cd "$(dirname "$0")/.." || exit 2
export MONO_IOMAP=all LANG=C.UTF-8
dotnet build tests/Testes.vbproj -v q -nologo || exit 1
rm -f tests/bin/resultado.xml
xvfb-run -a mono tests/bin/xunit.console.exe tests/bin/Testes.dll -noappdomain -parallel none -xml tests/bin/resultado.xml "$@"
# The results decide: Mono's Windows Forms may still crash finalizing a tray icon as the
# process ends, after they are written.
[ -s tests/bin/resultado.xml ] || { echo "0 passed, 1 failed"; exit 1; }
contagem() { grep -o "<assembly [^>]* $1=\"[0-9]*\"" tests/bin/resultado.xml | grep -o '[0-9]*"$' | tr -d '"'; }
passed=$(contagem passed) failed=$(($(contagem failed) + $(contagem errors)))
echo "$passed passed, $failed failed"
[ "$passed" -gt 0 ] && [ "$failed" -eq 0 ]
