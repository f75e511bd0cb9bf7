namespace SelnoTix.Controller.RouteDataController.RouteService
{
    /// <summary>
    /// The performance-based navigation capabilities of item 18 PBN/ (two-character codes A1..T2).
    /// </summary>
    public enum PBNCapabilities
    {
        RNAV10,
        RNAV5All, RNAV5GNSS, RNAV5DME, RNAV5VORDME, RNAV5INSOrIRS, RNAV5LoranC,
        RNAV2All, RNAV2GNSS, RNAV2DMEDME, RNAV2DMEDMEIRU,
        RNAV1All, RNAV1GNSS, RNAV1DMEDME, RNAV1DMEDMEIRU,
        RNP4,
        RNP1All, RNP1GNSS, RNP1DME, RNP1DMEIRU,
        RNPApproach, RNPApproachBAROVNAV,
        RNPARApproachWithRF, RNPARApproachWithoutRF
    }

    /// <summary>
    /// The radio communication and navigation equipment of item 10a (one letter each).
    /// </summary>
    public enum RadioAndNavEquipmentEnum
    {
        Nil, StandardEquipment, GBASLandingSystem, LPV, LORAN, DME, ADF, GNSS, HFRTF, INS, MLS, ILS, VOR,
        PBN, TACAN, UHF, VHF, RVSM, MNPS, VHF833Spacing, Other
    }
}
