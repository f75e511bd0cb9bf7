/*
 * Reload strategy that never signals a change: nothing in it calls OnDataChanged, so DataChanged
 * handlers are never invoked.
 */
using System;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;

namespace SelnoTix.Domain.DataReloadStrategies
{
    public class MNoReloadDataReloadStrategy: IMDataReloadStrategy    
    {
        #region Constructor

        public MNoReloadDataReloadStrategy()
        {
        }

        #endregion

        #region IDisposable
        /// <summary>
        /// Has nothing to release.
        /// </summary>
        public void Clean()
        {
        }
        #endregion

        #region IMDataReloadStrategy Members

        public event EventHandler DataChanged;

        #endregion

        #region Event Invokers

        /// <summary>
        /// Virtual so that a subclass can raise DataChanged itself.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e)
        {
            // No null reference exception (if tests called this handler first which is impossible actually)
            if (DataChanged != null)
                DataChanged(this, e);
        }

        #endregion
    }
}
