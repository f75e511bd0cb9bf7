using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace EnumUtilities
{
    /// <summary>
    /// One enum member: its value and the text of its [Description] attribute (the member name when it has none).
    /// </summary>
    public class ValueDescription
    {
        public object Value { get; set; }
        public object Description { get; set; }
    }

    public static class EnumHelper
    {
        /// <summary>
        /// Lists every member of the enum type in declaration order with its description.
        /// </summary>
        public static IList<ValueDescription> GetAllValuesAndDescriptions(Type enumType)
        {
            return Enum.GetValues(enumType).Cast<object>().Select(value =>
            {
                var member = enumType.GetField(Enum.GetName(enumType, value));
                var description = (DescriptionAttribute)Attribute.GetCustomAttribute(member, typeof(DescriptionAttribute));
                return new ValueDescription { Value = value, Description = description?.Description ?? member.Name };
            }).ToList();
        }
    }
}
