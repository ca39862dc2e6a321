/*
 * Declares the COM-visible dual interface whose one call, DispWindow, has dispatch id 1.
 */
using System;
using System.Runtime.InteropServices;

namespace RecednChecker
{
    [Guid("DED0A15A-AAC7-42f3-9759-FC920AD4CFD6")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface ISetMaster
    {
        [DispId(1)]
        void DispWindow();

    }
}
