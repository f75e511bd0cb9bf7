/*
 * Disposable timer contract with one method that marks an intermediate point, optionally labelled.
 */
using System;

namespace SelnoTix.Utility.ASErrorHandling.Log
{
    public interface IASTimer : IDisposable
    {
        void PrintInterMediatePoint(string label = null);
    }
}
