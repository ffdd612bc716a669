#!/bin/sh
# Links each file in firmware/ under the folder given as firmware\<name>, the relative path that
# frmMain opens: under Mono a relative path keeps its backslash as part of the file name.
cd "$1"
for f in firmware/*; do ln -sfn "$f" "firmware\\${f#firmware/}"; done
