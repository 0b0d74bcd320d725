#!/usr/bin/env bash
# Writes the Windows shell-folder values that the suite reads (ShellFolders.cs) into Mono's registry
# of the user who runs it; values already there stay. Returns at once and leaves nothing running.
set -euo pipefail
cd "$(dirname "$0")/../.."
mkdir -p .build
mcs -nologo -out:.build/ShellFolders.exe stubs/ShellFolders/ShellFolders.cs
mono .build/ShellFolders.exe
