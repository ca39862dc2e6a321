: "The old generation of kusuri.dbf, kept as kusuri?.dbf: the installer fills in its number. Run in drs/win3 (here by the shell)."
cp ../dbf/kusuri.dbf ../dbf/kusuri?.dbf
