@echo off
rem Sample package of the stand-in package share: stands in for 7-Zip's silent install.
exit 0
