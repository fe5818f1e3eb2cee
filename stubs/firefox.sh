#!/bin/sh
# Stand-in for Firefox, set as FirefoxPath on the Options screen: records its arguments
# in the file named by BROWSER_LOG (browser-urls.txt when unset).
echo "firefox $*" >> "${BROWSER_LOG:-browser-urls.txt}"
