#!/usr/bin/env bash
# Builds both parts, puts their assemblies into example/bin and serves the example on 127.0.0.1 with the WebHost stand-in (stubs/WebHost).
set -euo pipefail
cd "$(dirname "$0")/.."
export LC_ALL=zh_CN.GBK MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
dotnet build Backend.slnx
mkdir -p example/bin
cp 001_TalveRex/src/bin/Debug/net48/TalveRex.dll 002_FenlaBex/src/*/bin/Debug/net48/*.dll stubs/WebHost/bin/Debug/net48/WebHost.exe example/bin/
exec mono example/bin/WebHost.exe example "${PORT:-8080}"
