#!/bin/sh
# Stand-in for the web browser, set as xdg-open's $BROWSER: records each URL it is asked
# to open in the file named by BROWSER_LOG (browser-urls.txt when unset).
echo "$1" >> "${BROWSER_LOG:-browser-urls.txt}"
