/*
 * Numbers the ten user airport fields from 1, matching the row indexes that Load reads after
 * CSVFile's line-number column at 0.
 */
namespace SelnoTix.Foundation.Legacy.UserAirports
{
    // ID;Name;Lat;Lon;Var;Elev;RwyL;Iata;Remarks;Fir
    // 1;2 ;3  ;4  ;5  ;6   ;7   ;8   ;9      ;10
    public enum UserAptColumns
    {
        ID = 1,
        Name = 2,
        Lat = 3,
        Lon = 4,
        Var = 5,
        Elev = 6,
        RwyL = 7,
        Iata = 8,
        Remark = 9,
        Fir = 10
    }
}
