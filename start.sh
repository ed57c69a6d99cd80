#!/usr/bin/env bash
# Builds pview and the data-acquisition stand-in, lays out the program folder where the program's
# own Windows paths lead under MONO_IOMAP=all, writes sample shots into its data folder and starts
# the program on the current DISPLAY.
set -e
cd "$(dirname "$0")"
dotnet build src/pview.vbproj -nologo -v q -clp:ErrorsOnly -o build/pview
dotnet build stubs/camacstub.vbproj -nologo -v q -clp:ErrorsOnly -o build/camacstub
prog="run/C:/Program Files (x86)/pview"
mkdir -p "$prog/data" "run/C:/Documents and Settings/plotuser/デスクトップ"
cp -r build/pview/. "$prog/"
# The program changes into its folder, and each later ChDir to the same path is then relative to it.
ln -sfn ../.. "$prog/C:"
mono build/camacstub/camacstub.exe "$prog/data" 43300 43301 99302
cd run
MONO_IOMAP=all exec mono "C:/Program Files (x86)/pview/pview.exe"
