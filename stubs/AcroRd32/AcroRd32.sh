#!/bin/sh
# Stand-in for the Adobe Reader executable (AcroRd32.exe), which Linux does not have: it shows
# nothing and writes the arguments it was started with, one a line, to args.txt beside itself.
printf '%s\n' "$@" > "$(dirname "$0")/args.txt"
