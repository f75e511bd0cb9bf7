/*
 * Event argument carrying the id of a stored message that CInfoErrorController removed, sent with
 * its UserHandled event; the id stays settable after construction.
 */
using System;

namespace CErrorController.Events
{
    public class InfoErrorHandled : EventArgs
    {
        #region Members

        private Guid m_guid;
        #endregion
        #region Propertys
        public Guid Guid
        {
            get { return m_guid; }
            set { m_guid = value; }
        }
        #endregion
        #region Constructor

        public InfoErrorHandled(Guid guid)
        {
            m_guid = guid;
        }
        #endregion
    }
}
