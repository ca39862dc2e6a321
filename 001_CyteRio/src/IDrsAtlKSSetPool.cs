/*
 * Describes the dual COM interface of a pool that reports its table and index names and stores a
 * version date range.
 */
namespace CyteRio
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// Its members match the pool members of DrsOleKSSetPoolClass, but here the DispIds run from 1
    /// to 3.
    /// </summary>
    [Guid("985BEB75-D365-4847-B29A-56820449B9D2")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface IDrsAtlKSSetPool
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTblName();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNdxName([In] short nIndex);
        [DispId(3)]
        short StoreVersionToDB([In] int StaDate, [In] int EndDate);
    }
}
