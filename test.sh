#!/bin/bash
# Builds and starts the site in the background on an empty database (yours is kept aside and put back),
# runs the tests in tests/ against it, stops the site and exits with the tests' status.
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
DB=src/App_Data/NursingNotes.db
[ -f $DB ] && mv $DB $DB.kept
./start.sh &
SITE=$!
trap 'kill $SITE; wait $SITE; rm -f $DB; [ -f $DB.kept ] && mv $DB.kept $DB' EXIT
until curl -sf -o /dev/null "http://127.0.0.1:$PORT/Host/Portal.html"; do
  kill -0 $SITE 2>/dev/null || exit 1
  sleep 1
done
SITE_URL="http://127.0.0.1:$PORT" dotnet test tests
