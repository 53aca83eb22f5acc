# Starts the stand-ins that the tests and the programs talk to (sourced by test.sh and the
# README's start commands); each is started once and found running the next time.
