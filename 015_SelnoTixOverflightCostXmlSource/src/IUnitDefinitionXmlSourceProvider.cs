/*
 * Contract for any source that supplies the unit definition set.
 */
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IUnitDefinitionXmlSourceProvider
    {
        UnitDefinitionSet GetUnitDefinitionSet();
    }
}
