/*
 * Uri subclass whose constructor accepts either relative or absolute path strings.
 */
using System;

namespace SelnoTix.Utility.ASIoUtility
{
    public class ASUri : Uri
    {
        public ASUri(string Path) : base(Path, UriKind.RelativeOrAbsolute)
        {
        }
    }
}
