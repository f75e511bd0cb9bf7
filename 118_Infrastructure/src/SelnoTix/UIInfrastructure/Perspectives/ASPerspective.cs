namespace SelnoTix.UIInfrastructure.Perspectives
{
    /// <summary>
    /// A named window layout of a module, registered with the ASPerspectiveManager.
    /// </summary>
    public class ASPerspective
    {
        public ASPerspective(string applicationModuleName, string name)
        {
            ApplicationModuleName = applicationModuleName;
            Name = name;
        }

        public string ApplicationModuleName { get; private set; }

        public string Name { get; private set; }
    }

    /// <summary>
    /// A layout designed for one screen size.
    /// </summary>
    public class ASScreenSizeDepedentPerspective : ASPerspective
    {
        public ASScreenSizeDepedentPerspective(string applicationModuleName, string name, double designWidth, double designHeight)
            : base(applicationModuleName, name)
        {
            DesignWidth = designWidth;
            DesignHeight = designHeight;
        }

        public double DesignWidth { get; private set; }

        public double DesignHeight { get; private set; }

        public double AspectRatio
        {
            get { return DesignWidth / DesignHeight; }
        }
    }
}
