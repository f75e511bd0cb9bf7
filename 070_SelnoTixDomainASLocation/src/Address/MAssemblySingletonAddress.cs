using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASLocation.Address
{ // The name is not correct. This is a representation of an assembly address
    // The assembly address may or may not have a Singleton factory type in the assembly
    public class MAssemblySingletonAddress : MPPSProgramAddress
    {
        string m_FactoryTypeName;
        /// <summary>
        /// Address of a program assembly file. The factory type name may be null when the assembly
        /// has none.
        /// </summary>
        public MAssemblySingletonAddress(ASFileName assemblyFileName, string singletonFactoryTypeName)
            : base(((ASPath)assemblyFileName).Path)
        {
            m_FactoryTypeName = singletonFactoryTypeName;
        }

        // Assembly name
        public ASFileName FileName
        {
            get { return new ASFileName(Path); }
        }

        // Factory type name
        public string FactoryTypeName
        {
            get { return m_FactoryTypeName; }
        }
    }
}
