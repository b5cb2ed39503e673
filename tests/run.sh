#!/usr/bin/env bash
# Builds everything, then runs the 002 library's tests and each test class of the program in a test host of its
# own (every start of the program is a process of its own, and Mono's Windows Forms keeps process-wide state).
# Run it under a display: xvfb-run -a bash tests/run.sh
# Left out until they are stable (issues 6 and 7): OwnClassesTests (its tests pass one by one, but in one host a test
# leaves the shared UI thread busy; LocalListShowsNamesIconsAndTheSpecialEntries fails) and FormMainJobsTests (its
# upload/download test failed twice in six runs: "1 / 2 (50%)" files done, or a time-out).
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build FTPSiteManager3.sln
dotnet test tests/XceedSSHProtocols.Tests --no-build
for class in FtpJobsTests SftpJobsTests WindowsCallsTests VendorServicesTests ResourcesTests; do
  dotnet test tests/FTPSiteManager3.Tests --no-build --filter "FullyQualifiedName~FTPSiteManager3.Tests.$class."
done
