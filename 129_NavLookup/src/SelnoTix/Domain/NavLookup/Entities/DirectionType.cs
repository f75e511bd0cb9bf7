/*
 * Three direction values, Forward, Backward and Both, stored as 0, 1 and 2.
 */
namespace SelnoTix.Domain.NavLookup.Entities
{
    enum DirectionType
    {
        Forward = 0,
        Backward = 1,
        Both = 2
    }
}
