#!/usr/bin/env bash
# Builds both parts and runs every test, in the environment of the Chinese servers the code was written for.
set -euo pipefail
cd "$(dirname "$0")"
export LC_ALL=zh_CN.GBK MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
dotnet test Backend.slnx -m:1
