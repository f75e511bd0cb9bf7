/*
 * Maps every public property of T to a column, using its position in the reflection property order
 * as the index and its name as the header.
 */
using System;
using System.Linq;
using System.Reflection;

namespace SelnoTix.Foundation.PelroVo
{
    public class ASCSVAutoMapping<T> : CsvMapper<T> where T : class, new()
    {
        public ASCSVAutoMapping() : base()
        {
            Type t = typeof(T);
            PropertyInfo[] properties = t.GetProperties();
            for (int i = 0; i < properties.Count(); ++i)
            {
                PropertyInfo propertyInfo = properties[i];
                CSVColumnInfo columnInfo = new CSVColumnInfo();
                columnInfo.PropertyDelegate = propertyInfo;
                columnInfo.Header = propertyInfo.Name;
                delegates.Add(i, columnInfo);
            }
        }
    }
}
