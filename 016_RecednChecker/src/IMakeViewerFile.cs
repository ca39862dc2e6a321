/*
 * Declares the COM-visible dual interface that takes an input file name and nine master paths
 * through its setters. Make then produces a file and returns a short.
 */
using System;
using System.Runtime.InteropServices;

namespace RecednChecker
{
    [ComVisible(true), Guid("11A4EC8E-D53D-4b9b-AA3A-2A0650D68E59")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IMakeViewerFile
    {
        [DispId(1)]
        short Make();
        [DispId(2)]
        string getUkeFileName();
        [DispId(3)]
        void setUkeFileName(string FileName);
        /// <summary>
        /// Sets the nine master paths.
        /// </summary>
        [DispId(4)]
        void SetMaster(string m1, string m2, string m3, string m4, string m5, string m6, string m7, string m8 , string m9);
    }
}
