namespace PivotCubeXLib {
    using System;
    using System.Runtime.InteropServices;

    internal sealed partial class IPivotCubeXEvents_EventProvider {
        /// <summary>
        /// Tears the provider down: every sink helper still advised is unadvised and the
        /// connection point is released, so the provider is back in its unconnected state. Dispose
        /// calls this; a failure on the way leaves the rest to the control.
        /// </summary>
        public void Finalize() {
            lock (this) {
                try {
                    if ((m_ConnectionPoint != null)) {
                        int count = m_aEventSinkHelpers.Count;
                        for (int index = 0; index < count; index++) {
                            IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        }
                        Marshal.ReleaseComObject(m_ConnectionPoint);
                        m_ConnectionPoint = null;
                        m_aEventSinkHelpers = null;
                    }
                }
                catch (Exception) {
                }
            }
        }
    }
}
