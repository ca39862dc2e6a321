/*
 * Wraps a creatable COM pool object through extern calls, extending the common pool shape with
 * cvisit and logic setters. Unlike its sibling pools, Select here returns an Array rather than a
 * short. Write calls come in three forms: StoreToDB with a Logic object, StoreVersionToDB with two
 * int dates, and SetCLogic with an unsigned int. The setters return short statuses from the native
 * side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CyteRio
{
    /// <summary>
    /// The Guid is the CLSID activated by new. This class implements IDrsAtlSBCommentPool rather
    /// than an interface in the naming pattern its sibling pools use.
    /// </summary>
    [ComImport]
    [Guid("4B5C0D08-69D5-4EAD-ACD9-C216F6DCB64D")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    public class DrsAtlSBCommentPoolClass : IDrsAtlSBCommentPool, DrsAtlSBCommentPool
    {
        /// <summary>
        /// The COM array result is marshalled as System.Array, so callers must index it as an
        /// array, not as a status code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern Array Select();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Get([In] short ctr);

        /// <summary>
        /// Logic here is an IDispatch object, unlike SetCLogic further down, which takes an
        /// unsigned int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern short StoreToDB([In] [MarshalAs(UnmanagedType.IDispatch)] object Logic, [In] short mode);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern short GetVersion(out int StartCvisit, out int EndCvisit);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void Zap();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern int GetRecordNumInBuf();

        /// <summary>
        /// DispIds skip from 6 to 9. Later members use 16 to 19, so 14 and 15 are unused too.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTblName();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Set();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetVerChar();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNdxName([In] short nIndex);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern short StoreVersionToDB([In] int StaDate, [In] int EndDate);

        /// <summary>
        /// Takes a short and an int and returns the native status without any checking on this
        /// side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern short SetCId3Ncode([In] short Id3, [In] int Ncode);

        /// <summary>
        /// GetCvisit and SetCvisit form a matching read and write pair on the native object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern int GetCvisit();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern short SetCvisit([In] int cvisit);

        /// <summary>
        /// The value is marshalled as a 32-bit unsigned int. It is distinct from the IDispatch
        /// Logic argument taken by StoreToDB.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern short SetCLogic([In] uint Logic);
    }
}
