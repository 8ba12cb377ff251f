#!/bin/sh
# Builds the program (and the coredll stand-in beside it), seeds the device's registry stand-in where its
# values are absent, and starts the program with the argument given: none, -toggle or -togglereset.
cd "$(dirname "$0")" && dotnet build src -v q -nologo || exit 1
export MONO_REGISTRY_PATH="$HOME/.mono/registry" MONO_IOMAP=all FONTCONFIG_FILE="$PWD/stubs/fonts.conf"
mkdir -p "$MONO_REGISTRY_PATH" && cp -rn stubs/registry/. "$MONO_REGISTRY_PATH/"
exec mono src/bin/Debug/net48/LooxButtonApp.exe "$@"
