#!/bin/sh
# Stand-in for what SetupManager opens or runs: the example workbooks DataExamples.xlsx and
# Welcome.xlsx and the scripts RegisterUser_ZalvaRa.bat and UnregisterUser_ZalvaRa.bat.
# stubs/setup.sh copies it under those names to where SetupManager looks. Mono here starts such
# a file itself and hands no document to a desktop opener, so the stand-in is executable and
# records its own path (the file that was opened or run) in the log.
echo "$0" >> "${ZALVARA_OPENED_LOG:-/tmp/zalvara-opened.log}"
