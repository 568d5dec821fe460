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
  # A run that ends without its results is run once more: Mono's native crash in libgdiplus was seen once
  # ("double free" in GdipDeleteFont), and its crash reporter then hung. timeout stops a run after 25 minutes;
  # it runs in a process group of its own, whose leftovers (the servers a crashed run started) are ended.
  for try in 1 2; do
    rm -f "bin/$part/TestResult.xml"
    (cd "bin/$part" && exec timeout -k 30 1500 xvfb-run -a -s "-screen 0 1280x1024x24" mono xunit.console.exe ValralixTests.dll -trait "Part=$part" -noshadow -xml TestResult.xml) &
    pid=$!; wait $pid; rc=$?
    kill -KILL -- -$pid 2>/dev/null
    [ -f "bin/$part/TestResult.xml" ] && break
    echo "The $part tests ended without results (exit $rc)."
  done
  if [ -f "bin/$part/TestResult.xml" ]; then
    read p f < <(python3 -c "import xml.etree.ElementTree as E,sys; a=E.parse(sys.argv[1]).getroot().findall('assembly'); print(sum(int(x.get('passed',0)) for x in a), sum(int(x.get('failed',0))+int(x.get('errors',0)) for x in a))" "bin/$part/TestResult.xml")
  else
    p=0; f=1
  fi
  passed=$((passed+p)); failed=$((failed+f))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
