/*
 * Event data naming the EStay item that changed and the name of its changed property.
 */
using System;
using SelnoTix.Domain.ASRoute.Entity;

namespace SelnoTix.Domain.ASRoute
{
    public class EStayChangedEventArgs : EventArgs
    {
        public EStay ItemChanged
        {
            get;
            set;
        }

        public string PropertyChanged
        {
            get;
            set;
        }

    }
}
