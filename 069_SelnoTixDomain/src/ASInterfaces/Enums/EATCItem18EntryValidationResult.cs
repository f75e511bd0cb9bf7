/*
 * Three-state validation outcome; NotSet is zero, so it is the default value.
 */
namespace SelnoTix.Domain.ASInterfaces.Enums
{
    public enum EATCItem18EntryValidationResult
    {
        NotSet = 0,
        Valid = 1,
        Invalid = 2
    }
}
