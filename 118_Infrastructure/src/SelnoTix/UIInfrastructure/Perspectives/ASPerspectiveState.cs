using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.UIInfrastructure.Perspectives
{
    /// <summary>
    /// A user's saved state of a perspective.
    /// </summary>
    public class ASPerspectiveState
    {
        public IUser User { get; set; }

        public ASPerspective Parrent { get; set; }

        public ASPerspectiveContent Content { get; set; }

        public DateTime LastModified { get; set; }
    }

    /// <summary>
    /// Where a saved state's content is kept.
    /// </summary>
    public abstract class ASPerspectiveContent
    {
    }

    /// <summary>
    /// Content kept in a file.
    /// </summary>
    public class ASExternalFilePerspectiveContent : ASPerspectiveContent
    {
        public string FilePath { get; set; }
    }
}
