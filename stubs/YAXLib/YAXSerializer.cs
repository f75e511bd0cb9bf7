// Stand-in for YAXLib (not served by NuGet here): YAXSerializer writes an object as XML and reads it
// back, following the YAX attributes of its type. Only the members that 024 calls. System.Xml.Linq
// does the XML work.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace YAXLib
{
    public class YAXSerializer
    {
        /// <summary>
        /// Each collection item is written as an element named Item, whatever its type; YAXLib
        /// names an item element after the item's type by default (Int32 for an int, for example),
        /// so XML from the real library reads back here as an empty collection.
        /// </summary>
        private const string ItemElement = "Item";
        private readonly Type m_Type;

        public YAXSerializer(Type type)
        {
            m_Type = type;
        }

        public string Serialize(object obj)
        {
            return write(XmlConvert(m_Type.Name), m_Type, obj, null).ToString();
        }

        public object Deserialize(string input)
        {
            return read(XElement.Parse(input), m_Type, null);
        }

        private static string XmlConvert(string name)
        {
            return System.Xml.XmlConvert.EncodeLocalName(name.Replace('`', '_'));
        }

        private static bool isSimple(Type type)
        {
            type = Nullable.GetUnderlyingType(type) ?? type;
            return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime) || type == typeof(TimeSpan) || type == typeof(Guid);
        }

        private static string toText(object value)
        {
            if (value is DateTime)
                return ((DateTime)value).ToString("o", CultureInfo.InvariantCulture);
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        private static object fromText(string text, Type type)
        {
            Type underlying = Nullable.GetUnderlyingType(type);
            if (underlying != null)
                return text.Length == 0 ? null : fromText(text, underlying);
            if (type == typeof(string))
                return text;
            if (type.IsEnum)
                return Enum.Parse(type, text);
            if (type == typeof(DateTime))
                return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            if (type == typeof(TimeSpan))
                return TimeSpan.Parse(text, CultureInfo.InvariantCulture);
            if (type == typeof(Guid))
                return Guid.Parse(text);
            return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        }

        private static Type itemType(Type collectionType)
        {
            if (collectionType.IsArray)
                return collectionType.GetElementType();
            Type enumerable = collectionType.GetInterfaces().Concat(new[] { collectionType })
                .FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            return enumerable != null ? enumerable.GetGenericArguments()[0] : typeof(object);
        }

        private static bool isCollection(Type type)
        {
            return type != typeof(string) && typeof(IEnumerable).IsAssignableFrom(type) && !type.IsDefined(typeof(YAXNotCollectionAttribute), true);
        }

        /// <summary>
        /// The members written for a type, after its YAXSerializableType attribute.
        /// </summary>
        private static IEnumerable<MemberInfo> members(Type type)
        {
            var kind = type.GetCustomAttribute<YAXSerializableTypeAttribute>(true)?.FieldsToSerialize ?? YAXSerializationFields.PublicPropertiesOnly;
            const BindingFlags all = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
            IEnumerable<MemberInfo> candidates;
            if (kind == YAXSerializationFields.PublicPropertiesOnly)
                candidates = type.GetProperties(BindingFlags.Instance | BindingFlags.Public).Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0);
            else
                candidates = hierarchy(type).SelectMany(t => t.GetFields(all | BindingFlags.DeclaredOnly)).Where(f => !f.IsDefined(typeof(System.Runtime.CompilerServices.CompilerGeneratedAttribute), false))
                    .Cast<MemberInfo>()
                    .Concat(type.GetProperties(BindingFlags.Instance | BindingFlags.Public).Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0));
            if (kind == YAXSerializationFields.AttributedFieldsOnly)
                candidates = candidates.Where(m => m.GetCustomAttributes(true).Any(a => a.GetType().Namespace == typeof(YAXSerializer).Namespace));
            return candidates.Where(m => !m.IsDefined(typeof(YAXDontSerializeAttribute), true));
        }

        private static IEnumerable<Type> hierarchy(Type type)
        {
            for (Type t = type; t != null && t != typeof(object); t = t.BaseType)
                yield return t;
        }

        private static Type memberType(MemberInfo member)
        {
            return member is PropertyInfo ? ((PropertyInfo)member).PropertyType : ((FieldInfo)member).FieldType;
        }

        private static XElement write(string name, Type declared, object value, YAXCollectionAttribute collection)
        {
            var element = new XElement(name);
            if (value == null)
                return element;
            Type type = value.GetType();
            // The runtime type is marked by a plain type attribute holding the assembly-qualified
            // name; YAXLib marks it with its own namespaced realtype attribute, so the two formats
            // do not read each other's derived or boxed values.
            if (type != declared)
                element.SetAttributeValue("type", type.AssemblyQualifiedName);
            if (isSimple(type))
            {
                element.Value = toText(value);
            }
            else if (isCollection(type))
            {
                var items = ((IEnumerable)value).Cast<object>();
                if (collection != null && collection.SerializationType == YAXCollectionSerializationTypes.Serially)
                    element.Value = string.Join(collection.SeparateBy, items.Select(toText));
                else
                    foreach (object item in items)
                        element.Add(write(ItemElement, itemType(type), item, null));
            }
            else
            {
                foreach (MemberInfo member in members(type))
                {
                    object memberValue = member is PropertyInfo ? ((PropertyInfo)member).GetValue(value) : ((FieldInfo)member).GetValue(value);
                    element.Add(write(XmlConvert(member.Name), memberType(member), memberValue, member.GetCustomAttribute<YAXCollectionAttribute>(true)));
                }
            }
            return element;
        }

        private static object read(XElement element, Type declared, YAXCollectionAttribute collection)
        {
            string typeName = (string)element.Attribute("type");
            Type type = typeName != null ? Type.GetType(typeName, true) : declared;
            if (isSimple(type))
                return element.IsEmpty ? null : fromText(element.Value, type);
            if (element.IsEmpty && !element.HasAttributes)
                return null;
            if (isCollection(type))
            {
                Type item = itemType(type);
                IEnumerable<object> items;
                if (collection != null && collection.SerializationType == YAXCollectionSerializationTypes.Serially)
                    items = element.Value.Split(new[] { collection.SeparateBy }, StringSplitOptions.RemoveEmptyEntries).Select(t => fromText(t.Trim(), item));
                else
                    items = element.Elements(ItemElement).Select(e => read(e, item, null));
                var list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(item));
                foreach (object value in items)
                    list.Add(value);
                if (type.IsArray)
                {
                    Array array = Array.CreateInstance(item, list.Count);
                    list.CopyTo(array, 0);
                    return array;
                }
                if (type.IsInstanceOfType(list))
                    return list;
                var target = Activator.CreateInstance(type, true);
                MethodInfo add = type.GetMethod("Add", new[] { item });
                foreach (object value in list)
                    add.Invoke(target, new[] { value });
                return target;
            }

            object result = Activator.CreateInstance(type, true);
            foreach (MemberInfo member in members(type))
            {
                XElement child = element.Element(XmlConvert(member.Name));
                if (child == null)
                    continue;
                object value = read(child, memberType(member), member.GetCustomAttribute<YAXCollectionAttribute>(true));
                if (member is PropertyInfo)
                    ((PropertyInfo)member).SetValue(result, value);
                else
                    ((FieldInfo)member).SetValue(result, value);
            }
            return result;
        }
    }
}
