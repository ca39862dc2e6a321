namespace OnLineSK
{
    /// <summary>
    /// Notice to a .NET caller of the ...CS methods, the counterpart of the PostMessage notice:
    /// wparam is the request kind in the high word and the client ID in the low word, lparam the
    /// state (XmlManager.XML_TIMEOUT, XML_RESULTOK, XML_RESULTNG, XML_PROSESSING,
    /// XML_NOTEXIST_MYNUMBER), msg a text for display.
    /// </summary>
    public delegate void OnLineSKEventHandler(int wparam, int lparam, string msg);
}
