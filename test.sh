#!/usr/bin/env bash
# Builds every part that compiles and runs the tests under Mono and Xvfb.
# The test assembly runs from each program's own output folder (the code reads its files
# beside the .exe): tests with Trait Part=Server in bin/Server, Part=Client in bin/Client.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build tests/ValralixTests.vbproj -nologo -v q || exit 1
passed=0; failed=0
for part in Server Client; do
  [ -d "bin/$part" ] || continue
  cp -n bin/Tests/* "bin/$part/" 2>/dev/null
  cp bin/Tests/ValralixTests.dll "bin/$part/"
  rm -f "bin/$part/TestResult.xml"
  (cd "bin/$part" && xvfb-run -a -s "-screen 0 1280x1024x24" mono xunit.console.exe ValralixTests.dll -trait "Part=$part" -noshadow -xml TestResult.xml)
  if [ -f "bin/$part/TestResult.xml" ]; then
    read p f < <(python3 -c "import xml.etree.ElementTree as E,sys; a=E.parse(sys.argv[1]).getroot().findall('assembly'); print(sum(int(x.get('passed',0)) for x in a), sum(int(x.get('failed',0))+int(x.get('errors',0)) for x in a))" "bin/$part/TestResult.xml")
  else
    p=0; f=1
  fi
  passed=$((passed+p)); failed=$((failed+f))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
