namespace Utility {
    /// <summary>
    /// More of 009's comfn for this program: its folder, its name (which names its database,
    /// settings file and mutex) and its logger are the ones 009's Const holds.
    /// </summary>
    public partial class comfn {
        public static string AppPath => Const.AppPath;
        public static string AppName => Const.AppName;
        public static Log Logger { get => Const.Logger; set => Const.Logger = value; }
    }
}
