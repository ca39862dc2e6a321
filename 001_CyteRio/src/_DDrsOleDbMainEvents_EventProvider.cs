/*
 * Links managed event handling to a COM object's connection point. The constructor stores the
 * object as an IConnectionPointContainer. Init then uses that container to find the connection
 * point for a fixed interface ID and creates the list that holds sink helpers. Init depends on the
 * container field, so it can only run after construction.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace CyteRio
{
    internal sealed partial class _DDrsOleDbMainEvents_EventProvider : _DDrsOleDbMainEvents_Event, IDisposable
    {
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint          m_ConnectionPoint;

        private void Init()
        {
            // Interface ID of the outgoing event interface, built from a fixed 16-byte array.
            System.Guid gGuid = new System.Guid(new byte[] { 0xA9, 0x58, 0x04, 0xAC, 0xEA, 0x1C, 0x1D, 0x10, 0xB8, 0x71, 0xEA, 0x22, 0x4B, 0x33, 0x04, 0x5E });
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pTmpConnectionPoint = null;

            m_ConnectionPointContainer.FindConnectionPoint(ref gGuid, out pTmpConnectionPoint);
            m_ConnectionPoint = pTmpConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }

        public _DDrsOleDbMainEvents_EventProvider(Object container)
        {
            // The cast throws if container does not implement IConnectionPointContainer, so
            // construction fails early for unsuitable objects.
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }

        public void Dispose()
        {
            // The cleanup runs once here, and suppressing finalization stops the garbage collector
            // from running it again.
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
