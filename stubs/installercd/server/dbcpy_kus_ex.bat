: "The old generation of kus_ex.dbf, kept as kus_ex?.dbf: the installer fills in its number. Run in drs/win3 (here by the shell)."
cp ../dbf/kus_ex.dbf ../dbf/kus_ex?.dbf
