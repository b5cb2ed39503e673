#!/usr/bin/env bash
# Builds everything, then runs the 002 library's tests and each test class of the program in a test host of its
# own (every start of the program is a process of its own, and Mono's Windows Forms keeps process-wide state).
# Run it under a display: xvfb-run -a bash tests/run.sh
# The tests of the classes that open dialogs run one test a host: after a modal dialog, Mono's message loop does not
# end when the main window closes on the test host's thread (the program's own process ends), so the next start waits.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build FTPSiteManager3.sln
dotnet test tests/XceedSSHProtocols.Tests --no-build
for class in FtpJobsTests SftpJobsTests WindowsCallsTests VendorServicesTests ResourcesTests; do
  dotnet test tests/FTPSiteManager3.Tests --no-build --filter "FullyQualifiedName~FTPSiteManager3.Tests.$class."
done
for test in $(dotnet test tests/FTPSiteManager3.Tests --no-build --list-tests | grep -oE 'FTPSiteManager3\.Tests\.(OwnClassesTests|FormMainJobsTests)\.[A-Za-z0-9_]+' | sort -u); do
  dotnet test tests/FTPSiteManager3.Tests --no-build --filter "FullyQualifiedName=$test"
done
