/*
 * Declares the COM-visible dual interface through which a client checks a UKE file, either with
 * nine master paths or with a year-month string. It also initialises the checker by NYYMM or
 * cvisit and looks up master details by code, master type and field number. ForTestCheck and the
 * two-argument Check have no DispId.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using RecednChecker.Master;

namespace RecednChecker
{
    [ComVisible(true), Guid("C97CDCD1-56C8-4513-BF81-24D6B4BE8802")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ICheckUKE
    {
        [DispId(1)]
        int Check(string UkeFileName,
                  string mas1,
                  string mas2,
                  string mas3,
                  string mas4,
                  string mas5,
                  string mas6,
                  string mas7,
                  string mas8,
                  string mas9);

        int Check(string UkeFileName, string YYMM);

        [DispId(2)]
        string GetRecednMasterInfo(string RecednCode, string MasterType, int FieldNumber);

        [DispId(4)]
        void Init(int NYYMM);
        [DispId(5)]
        void InitByComeh(int cvisit);
        bool ForTestCheck();
    }
}
