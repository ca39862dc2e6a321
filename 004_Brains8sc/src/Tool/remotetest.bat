#!/bin/sh
echo "remotetest: ran on $(hostname) in $(pwd)" | tee -a remotetest.log
