: "Sample batch of the update, run in drs/win3 (here by the shell): notes that it ran."
echo "update.bat ran in $(pwd)" > update.txt
echo update.bat done
