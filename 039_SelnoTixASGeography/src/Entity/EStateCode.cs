/*
 * Holds one settable code string as a value type. The constructor defaults the code to "", but a
 * default(EStateCode) has a null Code.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;


namespace SelnoTix.ASGeography.Entity
{
    public struct EStateCode : IECountryCode
    {
        string m_Code;

        public EStateCode(string code="")
        {
            m_Code = code;
        }

        public string Code
        {
            get
            {
                return m_Code;
            }

            set
            {
                m_Code = value;
            }
        }
    }


}
