: "Sample batch that registers the licence checker, run in its folder (here by the shell): notes that it ran."
echo "licenseChk registered in $(pwd)" > licenseChk.txt
echo licenseChk registered
