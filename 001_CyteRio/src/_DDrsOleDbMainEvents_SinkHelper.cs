/*
 * A sink object with no class interface that is hidden in the type library; its public m_dwCookie
 * field starts at zero when constructed.
 */
namespace CyteRio
{
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class _DDrsOleDbMainEvents_SinkHelper : _DDrsOleDbMainEvents
    {
        public int m_dwCookie;

        internal _DDrsOleDbMainEvents_SinkHelper()
        {
            m_dwCookie = 0;
        }
    }
}
