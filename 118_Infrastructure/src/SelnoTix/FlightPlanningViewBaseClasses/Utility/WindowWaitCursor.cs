using System;
using System.Windows.Input;

namespace SelnoTix.FlightPlanningViewBaseClasses.Utility
{
    /// <summary>
    /// Shows the wait cursor over the application's windows until it is disposed.
    /// </summary>
    public class WindowWaitCursor : IDisposable
    {
        private readonly Cursor _previousCursor;

        public WindowWaitCursor()
        {
            _previousCursor = Mouse.OverrideCursor;
            Mouse.OverrideCursor = Cursors.Wait;
        }

        public void Dispose()
        {
            Mouse.OverrideCursor = _previousCursor;
        }
    }
}
