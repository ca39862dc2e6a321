using System;
using System.Runtime.InteropServices;

namespace OnLineSK
{
    /// <summary>
    /// The COM face of OnLineSKBase (its ComDefaultInterface): the calls the receipt program makes.
    /// The .NET-only calls (the ...CS variants with a handler, and those taking PERB, HOBUF or
    /// OnLineInfo) stay on the class.
    /// </summary>
    [ComVisible(true),
    Guid("4068E5C1-63A6-4c55-92DA-DFAA4C533CA1"),
    InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IOnlineSKBase
    {
        /// <summary>
        /// Takes a window handle, a message number and a client id; the .NET host never calls it
        /// and passes handlers to the CS variants of the imports instead.
        /// </summary>
        void SetMessageInfo(IntPtr hPosted, uint nUserMessage, ushort nClientId);
        /// <summary>
        /// Empties the patient list; the host calls it before each new scenario so that row indexes
        /// start again at 0.
        /// </summary>
        void ClearAllHoken();
        /// <summary>
        /// Both arguments are comma-separated TG_ tag strings, patient tags (TG_P_...) and
        /// insurance tags (TG_H_...), and each call appends one row.
        /// </summary>
        int AddHokenStr(String strPebuf, String strHobuf);
        /// <summary>
        /// Overwrites the row at Index with new tag strings; the host uses it to put back an
        /// insured number it had altered.
        /// </summary>
        int SetHokenStr(int Index, String strPebuf, String strHobuf);
        int GetHokenCount();
        /// <summary>
        /// nIndex selects a single row; the host passes -1 to send every row in one bulk request.
        /// </summary>
        void ExportShikakuRequestXml(int nIndex);
        /// <summary>
        /// msec and nDelete are the pair that every Import and Register call takes; the host passes
        /// 10000 or 20000 with 1, and 0 for nDelete on the card and OCR imports.
        /// </summary>
        int ImportShikakuResultXml(int msec, int nDelete);
        string GetShikakuResultXml(int nIndex);
        string GetShikakuResultXmlFileName(int nIndex);
        int DeleteShikakuResultXmlFile(int nIndex);
        /// <summary>
        /// Fills the code and message by ref for the error at nIndex; GetErrorMsgCount tells how
        /// many errors there are to read.
        /// </summary>
        int GetErrorMsg(int nIndex, ref string pnErrorCode, ref string pnErrorMsg);
        void GetHokenStr(int nIndex, ref String pstrPebuf, ref String pstrHobuf);
        /// <summary>
        /// Validity, reason and a change flag come back by ref for one row.
        /// </summary>
        int GetShikakuResult(int nIndex, ref int pnResult, ref String pstrReason, ref int pnChange);
        String GetReference(int nIndex);
        void SetReference(int nIndex, String strRef);
        /// <summary>
        /// nIndex -1 registers the references of all rows in one request, and a single index
        /// registers only that row.
        /// </summary>
        int RegisterHokenReference(int nIndex, int msec, int nDelete);
        /// <summary>
        /// The host calls this while an import is still waiting and no terminal answers.
        /// </summary>
        void StopWaitResultXml();
        void SetXmlFolder(String strRequestFolder, String strResultFolder);
        void SetFaceXmlFolder(String strResultFolder);
        void SetNetID(int netID);
        void SetIryoukikanBango(String iryoukikanBango);
        void SetShikakuKakuninbi(int year, int month, int day);
        /// <summary>
        /// nMode selects which text is returned; the host uses -1, 1, 2 and 4 and splits the
        /// multi-line result on newlines.
        /// </summary>
        String GetKakuninResultText(int nIndex, int nMode);
        void SetIkkatsuRetryTime(int second);
        void ShowErrMsg(int value);
        /// <summary>
        /// Takes three dates as year, month, day triples: start, end and last; the host passes
        /// zeros for the last.
        /// </summary>
        void SetYakuzaiKikan(int nIndex, int StartYear, int StartMonth, int StartDay, int EndYear, int EndMonth, int EndDay, int LastYear, int LastMonth, int LastDay);
        /// <summary>
        /// The host passes kind 3 here, both for drug information and, with
        /// SetReqMedicalTreatment(1), for treatment information.
        /// </summary>
        void ExportYakuzaiRequestXml(int nIndex, int nKind);
        void ImportYakuzaiResultXml(int msec, int nDelete);
        String GetYakuzaiResultXml(int nIndex);
        String GetYakuzaiResultXmlFileName(int nIndex);
        int DeleteYakuzaiResultXmlFile(int nIndex);
        /// <summary>
        /// The host requests kind 2 and then kind 1, importing each reply before sending the next
        /// request.
        /// </summary>
        void ExportTokuteikenshinRequestXml(int nIndex, int nKind);
        void ImportTokuteikenshinResultXml(int msec, int nDelete);
        String GetTokuteikenshinResultXml(int nIndex);
        String GetTokuteikenshinResultXmlFileName(int nIndex);
        int DeleteTokuteikenshinResultXmlFile(int nIndex);
        int Init();
        void Exit();
        /// <summary>
        /// The host passes a start in yyyyMMddHHmmss form and an empty end.
        /// </summary>
        int SetFaceTaishoKikan(string strStart, string strEnd);
        int SetYakuzaiXmlHozonFolder(string strYakuzaiFolder);
        int SetTokuteikenshinXmlHozonFolder(string strKenshinFolder);
        /// <summary>
        /// These look-ups take a patient number such as 101, not a row index.
        /// </summary>
        void GetYakuzaiXmlProp(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize);
        void GetTokuteikenshinXmlProp(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize);
        void GetLastYakuzaiXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd);
        void SetGendogakutekiyoNinteishoTeikyo(int nIndex, int lTeikyoFlag);
        int SetYakuzaiPdfHozonFolder(string strYakuzaiFolder);
        void GetYakuzaiPdfInfo(int lPidnum, ref string pstrUpdate);
        int OpenYakuzaiPdf(int lPidnum);
        int SetTokuteikenshinPdfHozonFolder(string strTokuteikenshinFolder);
        void GetTokuteikenshinPdfInfo(int lPidnum, ref string pstrUpdate);
        int OpenTokuteikenshinPdf(int lPidnum);
        void GetYakuzaiEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd);
        void GetTokuteikenshinEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd);
        /// <summary>
        /// The host passes tomorrow's date as yyyyMMdd, so every file made during the run falls
        /// before the limit.
        /// </summary>
        int ClearFaceFolder(string strLimitTime);
        int ClearResFolder(string strLimitTime);
        int ClearDelFile(string strLimitTime);
        int SetSortOrder(int lKind);
        void SetDifferenceMode(int lKind);
        void GetShinryoPdfInfo(int lPidnum, ref string pstrUpdate);
        int OpenShinryoPdf(int lPidnum);
        void GetShinryoEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd);
        void GetLastShinryoXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd);
        void GetShujutsuEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd);
        string GetProcessExecutionTime(int nIndex);
        void SetCompareMode(int CompareMode);
        int SetShikakuResultXml(int nIndex, string ShikakuResultXml);
        int GetGendogakutekiyoNinteishoTeikyo(int nIndex);
        int GetTokuteishippeiRyoyoJuryoshoTeikyo(int nIndex);
        /// <summary>
        /// Fills pIndexList by ref with row indexes; the host supplies an array of ten and prints
        /// the return value as the row count.
        /// </summary>
        int GetSamePatientList(int nIndex, ref int[] pIndexList);
        int GetReferenceClassification(int nIndex);
        string GetInsuredCardClassification(int nIndex);
        void ImportOCRShikakuResultXml(int msec, int nDelete);
        int ClearOCRFolder(string strLimitTime);
        void SetOCRXmlFolder(String strResultFolder);
        void SetOCRTaishoKikan(string strStart, string strEnd);
        int GetIryokenCount(int nIndex);
        int GetCurrentIryokenPos(int nIndex);
        /// <summary>
        /// Returns whether the position was set; the host selects position 1 and then reads it back
        /// with GetCurrentIryokenPos.
        /// </summary>
        bool SetCurrentIryokenPos(int nIndex, int nPos);
        string GetIryokenText(int nIndex, int nPos);
        void SetMultiXmlHozonFolder(string strMultiFolder);
        int ExportItakusakiRequestXml(int year, int month);
        void ImportItakusakiResultXml(int msec, int nDelete);
        /// <summary>
        /// strFile is a name returned by GetMultiUploadResultFile; the host also passes an empty
        /// string to see what comes back.
        /// </summary>
        int ExportMultiDownloadRequestXml(string strFile);
        void ImportMultiDownloadResultXml(int msec, int nDelete);
        /// <summary>
        /// nKind is an OR of the IkkatsuType values 1, 4 and 8; the count it returns bounds the
        /// indexes of the GetMultiUploadResult... calls.
        /// </summary>
        int ReadMultiUploadResult(int nKind);
        String GetMultiUploadResultFile(int nIndex);
        int GetMultiUploadResultKind(int nIndex);
        void GetMultiUploadResultInfo(int nIndex, ref string pstrNumber, ref string pstrReception);
        /// <summary>
        /// The host passes two empty strings before calling ReadMultiDownloadResult.
        /// </summary>
        int SetMultiStartKikan(string strStart, string strEnd);
        int ReadMultiDownloadResult(int nKind);
        String GetMultiDownloadResultFile(int nIndex);
        int GetMultiDownloadResultKind(int nIndex);
        void GetMultiDownloadResultInfo(int nIndex, ref string pstrNumber, ref string pstrExcution, ref string pstrDate);
        /// <summary>
        /// Reads a downloaded result file into the patient list; the host then reads GetHokenCount
        /// and GetErrorMsgCount.
        /// </summary>
        int ImportMultiResultXml(string strFile);
        int ClearMultiFolder(string strLimitTime);
        int DeleteMultiResultXmlFile(string strFile);
        void ClearError();
        /// <summary>
        /// Success and failure counts come back by ref; the host prints the return value as the
        /// number of zip files.
        /// </summary>
        int UnzipMultiDownload(ref int plSuccess, ref int plFailure);
        int GetErrorMsgCount();
        void ExportShikakuHomonRequestXml(int nIndex);
        int ImportShikakuHomonResultXml(int msec, int nDelete);
        void ExportShikakuOnlineRequestXml(int nIndex);
        int ImportShikakuOnlineResultXml(int msec, int nDelete);
        void ExportEtsuranTorikeshiRequestXml(int nIndex);
        int ImportEtsuranTorikeshiResultXml(int msec, int nDelete);
        /// <summary>
        /// The host sets 1 around a single drug request and its import, then sets 0 again before
        /// reading the treatment results.
        /// </summary>
        void SetReqMedicalTreatment(int nFlag);
        int ExportHomonShinryoRequestXml(int DouiStartY, int DouiStartM, int DouiStartD, int DouiEndY, int DouiEndM, int DouiEndD);
        void ImportHomonShinryoResultXml(int msec, int nDelete);
        /// <summary>
        /// Takes two date ranges, each given as start and end in year, month, day order.
        /// </summary>
        int ExportOnlineShinryoRequestXml(int DouiStartY, int DouiStartM, int DouiStartD, int DouiEndY, int DouiEndM, int DouiEndD, int JushinStartY, int JushinStartM, int JushinStartD, int JushinEndY, int JushinEndM, int JushinEndD);
        void ImportOnlineShinryoResultXml(int msec, int nDelete);
        /// <summary>
        /// Gives the same number and execution time as GetMultiDownloadResultInfo, plus the two
        /// date ranges as strings.
        /// </summary>
        void GetMultiDownloadResultInfo2(int nIndex, ref string pstrNumber, ref string pstrExcution, ref string pstrDouiStart, ref string pstrDouiEnd, ref string pstrJushinStart, ref string pstrJushinEnd);
        int ClearMultiUploadResult();
        int ClearMultiDownloadResult();
    }
}
