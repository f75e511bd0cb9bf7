/*
 * Carries a weight as a number and a WeightUnit over the data contract, and converts between that
 * form and ASMass. The ASMass constructor copies BaseValue and maps the mass's unit type onto the
 * enum. ToASMass builds a unit object back from the enum. GetWeightInPound converts the stored
 * value to pounds with a fixed factor.
 */
using System.Runtime.Serialization;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "Weight")]  
    public class EDTOWeight
    {
        public EDTOWeight()
        {
        }

        public EDTOWeight(ASMass mass)
        {
            Value = mass.BaseValue;
            // Kilogram is the fallback for any unit that is neither Pound nor Tonne.
            Unit = WeightUnit.Kilogram;
            if (mass.Unit is Pound)
            {
                Unit = WeightUnit.Pound;
            }
            else if (mass.Unit is Tonne)
            {
                Unit = WeightUnit.Tonnes;
            }
        }

        [DataMember()]
        public double Value { get; set; }

        [DataMember()]
        public WeightUnit Unit { get; set; }

        public ASMass ToASMass()
        {
            IMassUnit unit = null;

            if (Unit == WeightUnit.Kilogram)
            {
                unit = new Kilogram();
            }
            else if (Unit == WeightUnit.Pound)
            {
                unit = new Pound();
            }
            else if (Unit == WeightUnit.Tonnes)
            {
                unit = new Tonne();
            }

            return ASMass.Create(Value, unit);
        }

        public double GetWeightInPound()
        {
            if (Unit == WeightUnit.Pound)
            {
                return Value;
            }
            else if (Unit == WeightUnit.Kilogram)
            {
                // 100 kg gives 220.462234 lb.
                return Value * 2.20462234;
            }
            else if (Unit == WeightUnit.Tonnes)
            {
                // Tonnes go through kilograms first, so 2 t becomes 2000 kg and then 4409.24468
                // lb.
                return  Value * 1000 * 2.20462234;
            }

            // Reached only when Unit holds a value outside the three handled members, such as an
            // integer cast to the enum.
            return 0;
        }    
    }
}
