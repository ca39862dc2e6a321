using System;

namespace OnLineSK
{
    /// <summary>
    /// A request written to the request folder whose reply XmlManager waits for: the reply names it
    /// expects (XML, PDF, ZIP), the time from which a reply counts, and the reader that takes it.
    /// </summary>
    public interface IWaitingXML
    {
        OSKXmlReader GetReader();
        string ResXmlName { get; }
        DateTime StartTime { get; }
        bool IsPDF { get; }
        string PDFName { get; }
        bool IsZIP { get; }
        string ZIPName { get; }
        bool IsIkkatsu { get; }
    }
}
