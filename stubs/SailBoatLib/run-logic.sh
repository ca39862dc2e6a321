#!/usr/bin/env bash
# The host's part (stand-in for the SB receipt engine): loads a claim (stubs/SailBoatLib/claims/NAME.txt or a
# path), creates the logic class by name from SBLogic_HP202404.dll, hands it the engine (Init), calls CalcHP for
# each row carrying one of its logic numbers, and prints the claim after.
#   stubs/SailBoatLib/run-logic.sh CLAIM LOGIC      e.g.  run-logic.sh tax-997 SBL997ShouhizeiHP_HKS202410
# With HOKEN7=1 the host runs the logic as the receipt program 7 does (Hoken7Mode).
# LOGIC SBAddCmt is 018's selectable-comment plug-in (SBAddCmt.dll): the host, as the receipt program 7
# (Hoken7Mode), hands it the master database too (InitOlemas, OLEMAS32 stand-in) and runs it once for the claim in
# the DRS win3 folder DRS_WIN3 (drs.ini, file.tbl, the tables; its window needs a display).
set -euo pipefail
cd "$(dirname "$0")/../.."
claim=$1; [ -f "$claim" ] || claim=stubs/SailBoatLib/claims/$1.txt
if [ "$2" = SBAddCmt ]; then
R=$PWD; D=$R/018_SBAddCmt/src/bin/Debug/net48; claim=$(realpath "$claim")
cd "${DRS_WIN3:?DRS_WIN3: the DRS win3 folder to run in}"
MONO_IOMAP=all csharp -r:$D/SailBoatLib.dll -r:$D/SBLBase.dll -r:$D/SBAddCmt.dll -r:$R/stubs/Olemas/bin/Debug/net48/OLEMAS32.dll -e "
var engine = new SailBoatLib.SBEngine();
int h = engine.Open(SailBoatLib.SBClaim.Load(\"$claim\"));
SBLBase.HokenDefined.Hoken7Mode = true;
var cmt = new SBAddCmt.SBAddCmt();
cmt.InitOlemas(new OLEMAS32.DrsOleDbMain());
engine.Calculate(h, cmt);
Console.Write(SailBoatLib.SBEngine.Claim(h).Dump());"
exit
fi
D=019_SBLogic/src/bin/Debug/net48
MONO_IOMAP=all csharp -r:$D/SailBoatLib.dll -r:$D/SBLBase.dll -r:$D/SBLogic_HP202404.dll -e "
var engine = new SailBoatLib.SBEngine();
int h = engine.Open(SailBoatLib.SBClaim.Load(\"$claim\"));
SBLBase.HokenDefined.Hoken7Mode = \"${HOKEN7:-}\" == \"1\";
engine.Calculate(h, typeof(SBLBase.SBLogicBasicInfo).Assembly, \"SBLogic.$2\");
Console.Write(SailBoatLib.SBEngine.Claim(h).Dump());"
