/*
 * Abstract base that holds an engine's manufacturer name. The constructor stores the name through
 * the property, and ToString puts a fixed label in front of it.
 */
namespace SelnoTix.Domain.Aircraft
{

    /// <summary>
    /// Class for defining specifications of a Engine
    /// </summary>
    public abstract class EEngine
    {

        #region Constructions
        public EEngine(string manufactor)
        {
            EngningeManufactor = manufactor;
        }
        #endregion Constructions


        #region Properties

        private string engingeManufactor;

        public string EngningeManufactor
        {
            get { return engingeManufactor; }
            set { engingeManufactor = value; }
        }

        public override string ToString()
        {
            // If the manufacturer is null, the concatenation returns only the label text.
            return "Engninge produced by: " + EngningeManufactor;
        }
        #endregion Properties
    }
}
