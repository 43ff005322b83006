#!/bin/bash
# Builds the three parts and the stand-ins into bin/ and runs every test under Mono, with a
# registry, home and temporary folder of this run's own and windows on Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build FolderIconChanger.slnx -nologo -v q
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
run=$(mktemp -d)
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/bin" MONO_REGISTRY_PATH="$run/registry" HOME="$run" TMPDIR="$run"
xvfb-run -a mono "$runner" \
  001_NetTalnotraFolderIconChanger/tests/bin/Debug/net48/FolderIconChangerTests.dll \
  002_NetTalnotraFolderIconChanger/tests/bin/Debug/net48/FolderIconChangerInstallerTests.dll \
  003_NetTalnotraFolderIconChangerExec/tests/bin/Debug/net48/FolderIconChangerExecuteTests.dll \
  -noshadow -parallel none "$@"
