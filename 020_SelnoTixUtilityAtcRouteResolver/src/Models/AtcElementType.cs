/*
 * The kinds a single ATC route element can be classified as, with Unknown as the zero value.
 */
namespace SelnoTix.Utility.AtcRouteResolver.Models
{
    enum AtcElementType
    {
        Unknown,
        Empty,
        Point,
        Airway,
        DCT,
        Track,
        SID,
        STAR,
        Rule,
        Stay,
        InitialSpeedAltitude
    }
}
