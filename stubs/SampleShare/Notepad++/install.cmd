@echo off
rem Sample package of the stand-in package share: stands in for Notepad++'s silent install.
exit 0
