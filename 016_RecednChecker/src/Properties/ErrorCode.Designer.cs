namespace RecednChecker.Properties {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class ErrorCode {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal ErrorCode() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("RecednChecker.Properties.ErrorCode", typeof(ErrorCode).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string err1000 { get { return ResourceManager.GetString("err1000", resourceCulture); } }
        internal static string err1001 { get { return ResourceManager.GetString("err1001", resourceCulture); } }
        internal static string err1002 { get { return ResourceManager.GetString("err1002", resourceCulture); } }
        internal static string err1003 { get { return ResourceManager.GetString("err1003", resourceCulture); } }
        internal static string err1004 { get { return ResourceManager.GetString("err1004", resourceCulture); } }
        internal static string err1005 { get { return ResourceManager.GetString("err1005", resourceCulture); } }
        internal static string err1006 { get { return ResourceManager.GetString("err1006", resourceCulture); } }
        internal static string err1007 { get { return ResourceManager.GetString("err1007", resourceCulture); } }
        internal static string err1008 { get { return ResourceManager.GetString("err1008", resourceCulture); } }
        internal static string err1009 { get { return ResourceManager.GetString("err1009", resourceCulture); } }
        internal static string err1010 { get { return ResourceManager.GetString("err1010", resourceCulture); } }
        internal static string err1011 { get { return ResourceManager.GetString("err1011", resourceCulture); } }
        internal static string err1012 { get { return ResourceManager.GetString("err1012", resourceCulture); } }
        internal static string err1013 { get { return ResourceManager.GetString("err1013", resourceCulture); } }
        internal static string err1014 { get { return ResourceManager.GetString("err1014", resourceCulture); } }
        internal static string err1015 { get { return ResourceManager.GetString("err1015", resourceCulture); } }
        internal static string err1016 { get { return ResourceManager.GetString("err1016", resourceCulture); } }
        internal static string err1017 { get { return ResourceManager.GetString("err1017", resourceCulture); } }
        internal static string err1018 { get { return ResourceManager.GetString("err1018", resourceCulture); } }
        internal static string err1019 { get { return ResourceManager.GetString("err1019", resourceCulture); } }
        internal static string err1020 { get { return ResourceManager.GetString("err1020", resourceCulture); } }
        internal static string err1021 { get { return ResourceManager.GetString("err1021", resourceCulture); } }
        internal static string err1022 { get { return ResourceManager.GetString("err1022", resourceCulture); } }
        internal static string err1023 { get { return ResourceManager.GetString("err1023", resourceCulture); } }
        internal static string err1024 { get { return ResourceManager.GetString("err1024", resourceCulture); } }
        internal static string err1025 { get { return ResourceManager.GetString("err1025", resourceCulture); } }
        internal static string err1026 { get { return ResourceManager.GetString("err1026", resourceCulture); } }
        internal static string err1027 { get { return ResourceManager.GetString("err1027", resourceCulture); } }
        internal static string err1028 { get { return ResourceManager.GetString("err1028", resourceCulture); } }
        internal static string err1029 { get { return ResourceManager.GetString("err1029", resourceCulture); } }
        internal static string err1030 { get { return ResourceManager.GetString("err1030", resourceCulture); } }
        internal static string err1031 { get { return ResourceManager.GetString("err1031", resourceCulture); } }
        internal static string err1032 { get { return ResourceManager.GetString("err1032", resourceCulture); } }
        internal static string err1033 { get { return ResourceManager.GetString("err1033", resourceCulture); } }
        internal static string err1034 { get { return ResourceManager.GetString("err1034", resourceCulture); } }
        internal static string err1035 { get { return ResourceManager.GetString("err1035", resourceCulture); } }
        internal static string err1036 { get { return ResourceManager.GetString("err1036", resourceCulture); } }
        internal static string err1037 { get { return ResourceManager.GetString("err1037", resourceCulture); } }
        internal static string err1038 { get { return ResourceManager.GetString("err1038", resourceCulture); } }
        internal static string err1039 { get { return ResourceManager.GetString("err1039", resourceCulture); } }
        internal static string err1040 { get { return ResourceManager.GetString("err1040", resourceCulture); } }
        internal static string err1041 { get { return ResourceManager.GetString("err1041", resourceCulture); } }
        internal static string err1042 { get { return ResourceManager.GetString("err1042", resourceCulture); } }
        internal static string err1043 { get { return ResourceManager.GetString("err1043", resourceCulture); } }
        internal static string err1044 { get { return ResourceManager.GetString("err1044", resourceCulture); } }
        internal static string err1045 { get { return ResourceManager.GetString("err1045", resourceCulture); } }
        internal static string err1046 { get { return ResourceManager.GetString("err1046", resourceCulture); } }
        internal static string err1047 { get { return ResourceManager.GetString("err1047", resourceCulture); } }
        internal static string err1048 { get { return ResourceManager.GetString("err1048", resourceCulture); } }
        internal static string err1049 { get { return ResourceManager.GetString("err1049", resourceCulture); } }
        internal static string err1050 { get { return ResourceManager.GetString("err1050", resourceCulture); } }
        internal static string err1051 { get { return ResourceManager.GetString("err1051", resourceCulture); } }
        internal static string err1052 { get { return ResourceManager.GetString("err1052", resourceCulture); } }
        internal static string err1053 { get { return ResourceManager.GetString("err1053", resourceCulture); } }
        internal static string err1054 { get { return ResourceManager.GetString("err1054", resourceCulture); } }
        internal static string err1055 { get { return ResourceManager.GetString("err1055", resourceCulture); } }
        internal static string err1056 { get { return ResourceManager.GetString("err1056", resourceCulture); } }
        internal static string err1057 { get { return ResourceManager.GetString("err1057", resourceCulture); } }
        internal static string err1058 { get { return ResourceManager.GetString("err1058", resourceCulture); } }
        internal static string err1059 { get { return ResourceManager.GetString("err1059", resourceCulture); } }
        internal static string err1060 { get { return ResourceManager.GetString("err1060", resourceCulture); } }
        internal static string err1061 { get { return ResourceManager.GetString("err1061", resourceCulture); } }
        internal static string err1062 { get { return ResourceManager.GetString("err1062", resourceCulture); } }
        internal static string err1063 { get { return ResourceManager.GetString("err1063", resourceCulture); } }
        internal static string String1 { get { return ResourceManager.GetString("String1", resourceCulture); } }
    }
}
