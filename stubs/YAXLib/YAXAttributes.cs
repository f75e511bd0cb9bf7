// Stand-in for YAXLib (not served by NuGet here): the attributes that 024's entities carry. Only
// the members 024 uses; YAXSerializer reads them.
using System;

namespace YAXLib
{
    public enum YAXSerializationFields
    {
        PublicPropertiesOnly,
        AllFields,
        AttributedFieldsOnly
    }

    public enum YAXCollectionSerializationTypes
    {
        Recursive,
        Serially
    }

    /// <summary>
    /// Which members of a class are written: its public properties (the default), all its fields,
    /// or only the members that carry a YAX attribute.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct)]
    public class YAXSerializableTypeAttribute : Attribute
    {
        public YAXSerializationFields FieldsToSerialize { get; set; }
    }

    /// <summary>
    /// The field or property is written when its class writes only attributed fields.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXSerializableFieldAttribute : Attribute
    {
    }

    /// <summary>
    /// The member is not written.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXDontSerializeAttribute : Attribute
    {
    }

    /// <summary>
    /// The class is written member by member even if it is a collection.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXNotCollectionAttribute : Attribute
    {
    }

    /// <summary>
    /// How a collection member is written: element by element, or serially as one text with the
    /// items separated by SeparateBy.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXCollectionAttribute : Attribute
    {
        public YAXCollectionAttribute(YAXCollectionSerializationTypes serializationType)
        {
            SerializationType = serializationType;
            SeparateBy = " ";
        }

        public YAXCollectionSerializationTypes SerializationType { get; private set; }
        public string SeparateBy { get; set; }
    }
}
