/*
 * Declares a named track record with an integer id, a list of points and a flag marking whether it
 * is an OTS track.
 */
using System.Collections.Generic;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperSRSData
    {
        int SRSId { get; set; }
        string Identifier { get; set; }
        List<IAutoFastroutingWrapperSRSPoint> Points { get; set; }
        bool IsOTSTrack { get; set; }
    }
}
