#!/bin/sh
# Stand-in for the Windows Mobile device's folders, laid out at this machine's root (run as root).
# With MONO_IOMAP=all Mono reads \Windows\ as /Windows; it maps separators, not letter case, so
# \windows\ needs /windows as a link to /Windows.
mkdir -p /Windows/startup
[ -e /windows ] || ln -s /Windows /windows
