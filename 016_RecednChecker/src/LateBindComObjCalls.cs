namespace RecednChecker
{
    /// <summary>
    /// The OLEMAS32 calls here hand InvokeMethod their arguments one by one, e.g.
    /// InvokeMethod("GetPool", cvisit) or InvokeMethod("LoadAll"). LateBindComObj (018's
    /// SBAddCmt.LateBindComObj, linked in) takes them that way in InvokeMethodParams.
    /// </summary>
    static class LateBindComObjCalls
    {
        public static object InvokeMethod(this SBAddCmt.LateBindComObj obj, string name, params object[] args)
        {
            return obj.InvokeMethodParams(name, args);
        }
    }
}
