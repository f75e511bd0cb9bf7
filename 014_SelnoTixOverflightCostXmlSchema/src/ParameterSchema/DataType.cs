/*
 * Parameter datatypes; Unknown is 0, so a missing datatype attribute deserializes to it.
 */
namespace SelnoTix.OverflightCost.XmlSchema.ParameterSchema
{
    [System.Serializable]
    public enum DataType
    {
        Unknown,
        Double,
        String,
        Boolean
    }
}
