: "The old generation of kum_ex.dbf, kept as kum_ex?.dbf: the installer fills in its number. Run in drs/win3 (here by the shell)."
cp ../dbf/kum_ex.dbf ../dbf/kum_ex?.dbf
