/*
 * Declares a dispatch interface with three members whose DispIds start at 3. GetNdxName is
 * therefore dispatched as 3 here, but as 12 in the other pool interfaces.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("8C58E21B-0D08-4484-BBF9-F5C414747B37")]
    public interface IDrsOleSetmenuPool
    {
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName(short Index);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();
        [DispId(5)]
        short StoreVersionToDB(int StaDate, int EndDate);
    }
}
