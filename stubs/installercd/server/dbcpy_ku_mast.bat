: "The old generation of ku_maste.dbf, kept as ku_mast?.dbf: the installer fills in its number. Run in drs/win3 (here by the shell)."
cp ../dbf/ku_maste.dbf ../dbf/ku_mast?.dbf
