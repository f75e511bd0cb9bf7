/*
 * Holds the display names of the four passenger categories, defaulting them to Male, Female,
 * Children and Infant; each name can be replaced through its setter.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class EStructureNameParameters : IENameParameters
    {
        #region Constructors

        public EStructureNameParameters() : base()
        {
            MalePaxTypeName = "Male";
            FemalePaxTypeName = "Female";
            ChildrenPaxTypeName = "Children";
            InfantPaxTypeName = "Infant";
        }

        #endregion


        public string MalePaxTypeName { get; set; }
        public string FemalePaxTypeName { get; set; }
        public string ChildrenPaxTypeName { get; set; }
        public string InfantPaxTypeName { get; set; }
    }
}
