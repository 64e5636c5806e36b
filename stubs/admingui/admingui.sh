#!/bin/sh
# Stand-in for the product's admin program, a host that is not part of this repository:
# svif.startAdminGUI2 starts the program that the setting AdminGUIPath names, with the page as its
# argument. This one prints the page it was started at.
echo "admin program started at page $1"
