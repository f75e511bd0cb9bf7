/*
 * Lists, loads and saves specification files of one kind as XML in the shared route data folder of
 * the user's current account. The generic base is bound to ImportSpecification or
 * ExportSpecification and its file extension by the two small subclasses. LoadSpecification and
 * AddSpecification use the same element and attribute names, one element per setting and a Field
 * element per field, and enum settings are stored by member name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace RouteImportExportUtility
{
    public interface IImportExportSpecificationRepository
    {
        IEnumerable<ImportExportSpecificationBase> GetAllSpecifications();

        ImportExportSpecificationBase LoadSpecification(string fileName);

        /// <summary>Saves the specification to its FileName.</summary>
        void AddSpecification(ImportExportSpecificationBase specification);
    }

    /// <summary>
    /// The specification files of one kind (import *.ris, export *.res) in the account's route folder, each an
    /// XML file of the specification's settings and fields.
    /// </summary>
    public abstract class ImportExportSpecificationRepository<T> : IImportExportSpecificationRepository
        where T : ImportExportSpecificationBase, new()
    {
        private readonly string _folder;
        private readonly string _extension;

        protected ImportExportSpecificationRepository(IUser user, ImportExportFileExtensions extension)
        {
            // The folder is resolved once here, for the account current at construction; a later
            // account change does not move this repository.
            _folder = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.ROUTE, user.CurrentAccount).Path;
            _extension = extension.Description();
        }

        public IEnumerable<ImportExportSpecificationBase> GetAllSpecifications()
        {
            // A missing folder gives an empty list rather than an error.
            if (!Directory.Exists(_folder))
            {
                return Enumerable.Empty<ImportExportSpecificationBase>();
            }
            // The pattern is "*" plus the extension, such as *.ris; files are sorted by path and
            // all loaded at once, so an exception from any one file ends the call.
            return Directory.GetFiles(_folder, "*" + _extension).OrderBy(f => f).Select(LoadSpecification).ToList();
        }

        public ImportExportSpecificationBase LoadSpecification(string fileName)
        {
            // A missing bool element throws on its cast, while a missing string element gives
            // null; the root element's name is not checked.
            var root = XDocument.Load(fileName).Root;
            var specification = new T
            {
                FileName = fileName,
                FileFormat = Value<FileFormats>(root, "FileFormat"),
                FieldDelimiter = Value<FieldDelimiters>(root, "FieldDelimiter"),
                TextQualifier = Value<TextQualifiers>(root, "TextQualifier"),
                FirstRowContainsFieldNames = (bool)root.Element("FirstRowContainsFieldNames"),
                DateOrder = Value<DateOrders>(root, "DateOrder"),
                DateDelimiter = (string)root.Element("DateDelimiter"),
                TimeDelimiter = (string)root.Element("TimeDelimiter"),
                FourDigitYears = (bool)root.Element("FourDigitYears"),
                LeadingZerosInDates = (bool)root.Element("LeadingZerosInDates"),
                DecimalSymbol = (string)root.Element("DecimalSymbol")
            };
            // Fields are added in file order; OrderedFields later sorts them by Id or Start.
            foreach (var field in root.Elements("Field"))
            {
                specification.Fields.Add(new ImportExportSpecificationField
                {
                    Id = (int)field.Attribute("Id"),
                    Start = (int)field.Attribute("Start"),
                    Width = (int)field.Attribute("Width"),
                    FieldName = (string)field.Attribute("FieldName"),
                    DestinationFieldName = (string)field.Attribute("DestinationFieldName"),
                    DataType = (DataTypes)Enum.Parse(typeof(DataTypes), (string)field.Attribute("DataType"))
                });
            }
            return specification;
        }

        public void AddSpecification(ImportExportSpecificationBase specification)
        {
            // The root element is named after T, and the file at FileName is written whole,
            // replacing any earlier one. Null strings are written as empty, so they load back as
            // empty text rather than null.
            new XDocument(new XElement(typeof(T).Name,
                new XElement("FileFormat", specification.FileFormat),
                new XElement("FieldDelimiter", specification.FieldDelimiter),
                new XElement("TextQualifier", specification.TextQualifier),
                new XElement("FirstRowContainsFieldNames", specification.FirstRowContainsFieldNames),
                new XElement("DateOrder", specification.DateOrder),
                new XElement("DateDelimiter", specification.DateDelimiter ?? string.Empty),
                new XElement("TimeDelimiter", specification.TimeDelimiter ?? string.Empty),
                new XElement("FourDigitYears", specification.FourDigitYears),
                new XElement("LeadingZerosInDates", specification.LeadingZerosInDates),
                new XElement("DecimalSymbol", specification.DecimalSymbol ?? string.Empty),
                specification.Fields.Select(f => new XElement("Field",
                    new XAttribute("Id", f.Id), new XAttribute("Start", f.Start), new XAttribute("Width", f.Width),
                    new XAttribute("FieldName", f.FieldName ?? string.Empty),
                    new XAttribute("DestinationFieldName", f.DestinationFieldName ?? string.Empty),
                    new XAttribute("DataType", f.DataType)))))
                .Save(specification.FileName);
        }

        /// <summary>
        /// Enum.Parse matches member names case-sensitively and throws on a name not in the enum or
        /// on a missing element.
        /// </summary>
        private static TEnum Value<TEnum>(XElement root, string name)
        {
            return (TEnum)Enum.Parse(typeof(TEnum), (string)root.Element(name));
        }
    }

    /// <summary>
    /// Reads and writes *.ris files as ImportSpecification objects.
    /// </summary>
    public class ImportSpecificationRepository : ImportExportSpecificationRepository<ImportSpecification>
    {
        public ImportSpecificationRepository(IUser user)
            : base(user, ImportExportFileExtensions.AllImportSpecifications)
        {
        }
    }

    /// <summary>
    /// Reads and writes *.res files as ExportSpecification objects.
    /// </summary>
    public class ExportSpecificationRepository : ImportExportSpecificationRepository<ExportSpecification>
    {
        public ExportSpecificationRepository(IUser user)
            : base(user, ImportExportFileExtensions.AllExportSpecifications)
        {
        }
    }
}
