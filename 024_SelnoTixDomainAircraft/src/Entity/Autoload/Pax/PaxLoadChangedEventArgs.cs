/*
 * Event data holding the passenger load type a load changed to; it is set at construction and can
 * still be written afterwards.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload.Pax
{
    public class PaxLoadChangedEventArgs : EventArgs
    {

        #region Constructors/Destructors

        public PaxLoadChangedEventArgs(PaxLoadType newType)
        {
            this.NewType = newType;
        }


        #endregion

        #region Public Properties

        /// <exclude />
        public PaxLoadType NewType { get; set; }

        #endregion
    }
}
