/*
 * Holds an area's name and code, set only by the constructors, with equality and hashing based on
 * both values.
 */
namespace SelnoTix.Utility.GeoTools
{
     internal class AreaInfo : IAreaInfo
    {
         private string _Name;

         public string Name
        {
             get
            {
                return _Name;
            }
        }

         private string _Code;

         public string Code
        {
             get
            {
                return _Code;
            }
        }

         public AreaInfo(string name, string code)
        {
             _Name = name;
             _Code = code;
        }

         /// <summary>
         /// Copies both values from any IAreaInfo implementation.
         /// </summary>
         public AreaInfo(IAreaInfo info)
        {
             _Name = info.Name;
             _Code = info.Code;
        }

         public AreaInfo()
        {
             _Name = "";
             _Code = "";
        }

         public override int GetHashCode()
        {
             // Concatenation means ("ab","c") and ("a","bc") share a hash; Equals still tells them
             // apart.
             string str = _Name + _Code;
             return str.GetHashCode();
        }

         public override bool Equals(object obj)
        {
             // Only AreaInfo instances can compare equal; another IAreaInfo with matching values
             // returns false.
             AreaInfo info = obj as AreaInfo;

             if (info != null)
            {
                 return info.Name.Equals(Name) && info.Code.Equals(Code);
            }
             else
                 return false;
        }
    }
}
