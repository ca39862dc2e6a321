: "The old generation of logic.dbf, kept as logic?.dbf: the installer fills in its number. Run in drs/win3 (here by the shell)."
cp ../dbf/logic.dbf ../dbf/logic?.dbf
