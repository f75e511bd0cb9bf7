/*
 * A route warning that names a constraint by its ID, type and description and adds an instruction
 * text.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Warning : EntityBase
    {
        public string ConstraintDescription { get; set; }

        public string ConstraintID { get; set; }

        public string ConstraintType { get; set; }

        public string WarningInstruction { get; set; }
    }
}
