/*
 * Overrides the inherited STARTDATE hook so this variant reports the STARTDATE_202508 value.
 */
using SBLBase;

namespace SBLogic
{
    
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.AutomationProxy(false)]
    public partial class SBL18250HP_HKS202508 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// Because this is an override, calls made through the base type also get this value.
        /// </summary>
        public override long STARTDATE()
        {
            return STARTDATE_202508;
        }
    }

}
