#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests with NUnit's console runner under Mono.
# Needs the stand-in database (stubs/db/start-db.sh) and a display (DISPLAY).
set -e
cd "$(dirname "$0")"
dotnet build -c Release -nologo -v q
out=bin/Release/net48
runner=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')nunit.consolerunner/3.16.3/tools
# The runner sits next to the program so that My.Application.Info.DirectoryPath is the program's folder.
cp -r "$runner"/. "$out"/
cd "$out"
set +e
# A HOME of its own: Mono keeps the user's registry, where the tests store their settings, under HOME.
home=$(mktemp -d)
MONO_IOMAP=all HOME="$home" mono nunit3-console.exe JK_ImportVAT_AUTO1.Tests.dll --inprocess --result=TestResult.xml
rc=$?
rm -rf "$home"
set -e
passed=$(grep -o '<test-run [^>]*' TestResult.xml | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
failed=$(grep -o '<test-run [^>]*' TestResult.xml | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
echo "$passed passed, $failed failed"
exit $rc
