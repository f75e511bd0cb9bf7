/*
 * Holds a runway's name and length as text and copies both into a new instance when cloned.
 */
namespace WPFModule.AirportInformation.Services
{
    public class Runway : IRunway, System.ICloneable
    {
        public string Name { get; internal set; }

        public string Length { get; internal set; }
        public Runway Clone()
        {
            return new Runway()
            {
                Name = Name,
                Length = Length
            };
        }

        /// <summary>
        /// The ICloneable member forwards to the typed Clone, so both paths give the same copy.
        /// </summary>
        object System.ICloneable.Clone()
        {
            return Clone();
        }
    }
}
