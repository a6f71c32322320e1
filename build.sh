#!/bin/bash
# Builds the three programs, the isNetCheck library, the stand-ins in stubs/ and the tests.
# "bash build.sh test" then starts the update server stand-in and runs all tests (they start the
# programs, so run it under X: xvfb-run -a bash build.sh test).
set -e
cd "$(dirname "$0")"
for project in 001_GiljabiStart/src/GiljabiStart.vbproj 002_WindowsApplication1/src/App.vbproj \
        002_WindowsApplication1/src/isNetCheck/isNetCheck.csproj 003_extrac/src/extrac.vbproj \
        stubs/*/*.*proj tests/*/*.vbproj; do
    dotnet build -nologo -v q "$project"
done
# the helper runs through a hard link of mono named after it, as the README starts it
mono="$(readlink -f "$(command -v mono)")"
app=002_WindowsApplication1/src/bin/Debug/net48/App
[ "$app" -ef "$mono" ] || ln -f "$mono" "$app" 2>/dev/null || cp "$mono" "$app"
if [ "$1" = test ]; then
    bash stubs/server/serve.sh
    export MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit MONO_MANAGED_WATCHER=1
    mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
        tests/*/bin/Debug/net48/*.Tests.dll -noshadow -parallel none -xml tests/TestResults.xml
fi
