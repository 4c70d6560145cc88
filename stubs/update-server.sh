#!/usr/bin/env bash
# Stand-in update server (the real one can't be reached from here): serves release.json and the
# installer file from FOLDER on 127.0.0.1 with Python's own http.server.
# Usage: stubs/update-server.sh FOLDER [PORT]   (PORT defaults to 8765)
# Point ScadaViewer at it with SCADAVIEWER_UPDATE_URL=http://127.0.0.1:PORT/release.json
exec python3 -m http.server "${2:-8765}" --bind 127.0.0.1 --directory "$1"
