namespace SBAddCmt
{
    // The display settings stored with a user's choice (ResDicCS.Disp), as FormSelectKoumoku.btnOK_Click
    // writes them: 0 the window shows again with the choice, 1 the chosen comments go in without the window,
    // 2 nothing is chosen and the window does not show. SBAddCmt.CheckComment reads them the same way.

    /// <summary>Disp as SBReadCmt.GetUserSettings reads it (only AlwaysView shows the window).</summary>
    public enum eDisp
    {
        AlwaysView = 0,
        AlwaysInvisible = 1,
        Normal = 2,
    }

    /// <summary>Disp as FormSelectKoumoku.View compares it with the stored value (an int).</summary>
    public static class SelInputDspRec
    {
        public const int DspNotFixed = 0;
        public const int DspFixed = 1;
        public const int NoCmt = 2;
    }
}
