/*
 * Holds a draft flight's note, source path, status and source as plain settable properties with no
 * logic of their own.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Domain.DraftFlight.Entity
{
    public class EDraftFlightMetaData
    {
        public string DraftFlightNote { get; set; }
        public string DraftFlightSourcePath { get; set; }
        public DraftFlightStatus Status  { get; set; }
        public DraftFlightSource Source { get; set; }
    }
}
