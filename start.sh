#!/usr/bin/env bash
# Builds both scripts and the stand-in host (stubs/), lays out the game folder game/ and starts the
# host there. Type the host's commands on standard input (see README).
set -e
cd "$(dirname "$0")"
dotnet build ScriptMods.sln -c Release -nologo -v q -clp:ErrorsOnly >&2
mkdir -p game/scripts
ln -sfn scripts game/Scripts
# the game's own data file that the skate script adds its board models to
mkdir -p game/pc/data/maps/props/commercial
[ -f game/pc/data/maps/props/commercial/clothes.ide ] || printf 'objs\nend\n' > game/pc/data/maps/props/commercial/clothes.ide
cp stubs/bin/Release/net48/ScriptHookDotNet.exe game/
for part in PelriRiaScriptsMenu SkateIV; do
  [ -d "$part/bin/Release/net48" ] && cp "$part"/bin/Release/net48/*.dll game/scripts/
done
cd game
MONO_IOMAP=all exec mono ScriptHookDotNet.exe
