#!/usr/bin/env bash
# The host's part (stand-in for the SB receipt engine): loads a claim (stubs/SailBoatLib/claims/NAME.txt or a
# path), creates the logic class by name from SBLogic_HP202404.dll, hands it the engine (Init), calls CalcHP for
# each row carrying one of its logic numbers, and prints the claim after.
#   stubs/SailBoatLib/run-logic.sh CLAIM LOGIC      e.g.  run-logic.sh tax-997 SBL997ShouhizeiHP_HKS202410
set -euo pipefail
cd "$(dirname "$0")/../.."
claim=$1; [ -f "$claim" ] || claim=stubs/SailBoatLib/claims/$1.txt
D=019_SBLogic/src/bin/Debug/net48
MONO_IOMAP=all csharp -r:$D/SailBoatLib.dll -r:$D/SBLBase.dll -r:$D/SBLogic_HP202404.dll -e "
var engine = new SailBoatLib.SBEngine();
int h = engine.Open(SailBoatLib.SBClaim.Load(\"$claim\"));
engine.Calculate(h, typeof(SBLBase.SBLogicBasicInfo).Assembly, \"SBLogic.$2\");
print(SailBoatLib.SBEngine.Claim(h).Dump());"
