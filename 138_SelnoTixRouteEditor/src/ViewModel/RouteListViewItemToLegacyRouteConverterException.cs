/*
 * Exception that only carries a message and the inner exception that caused it.
 */
using System;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class RouteListViewItemToLegacyRouteConverterException : Exception
    {
        public RouteListViewItemToLegacyRouteConverterException(string message, Exception innerException) : base(message, innerException)
        { }
    }
}
