using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASRoute.Entity;

namespace RouteImportExportUtility
{
    /// <summary>A column of an import or export file and the route field it carries.</summary>
    public interface IImportExportSpecificationField : INotifyPropertyChanged
    {
        /// <summary>Place of the field in a delimited file.</summary>
        int Id { get; set; }

        /// <summary>First character of the field in a fixed-width file.</summary>
        int Start { get; set; }

        int Width { get; set; }

        /// <summary>Name of the column in the file.</summary>
        string FieldName { get; set; }

        /// <summary>Property of the company route (<see cref="ClsRouteListItem"/>) the column carries.</summary>
        string DestinationFieldName { get; set; }

        DataTypes DataType { get; set; }
    }

    public class ImportExportSpecificationField : IImportExportSpecificationField
    {
        private int _id;
        private int _start;
        private int _width;
        private string _fieldName;
        private string _destinationFieldName;
        private DataTypes _dataType;

        public event PropertyChangedEventHandler PropertyChanged;

        public int Id { get { return _id; } set { _id = value; OnPropertyChanged("Id"); } }

        public int Start { get { return _start; } set { _start = value; OnPropertyChanged("Start"); } }

        public int Width { get { return _width; } set { _width = value; OnPropertyChanged("Width"); } }

        public string FieldName { get { return _fieldName; } set { _fieldName = value; OnPropertyChanged("FieldName"); } }

        public string DestinationFieldName { get { return _destinationFieldName; } set { _destinationFieldName = value; OnPropertyChanged("DestinationFieldName"); } }

        public DataTypes DataType { get { return _dataType; } set { _dataType = value; OnPropertyChanged("DataType"); } }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }

    /// <summary>
    /// How routes are laid out in a file: format, delimiters, date and number style and the fields. Saved as a
    /// specification file (<see cref="FileName"/>) by the repositories.
    /// </summary>
    public abstract class ImportExportSpecificationBase
    {
        /// <summary>Raised with the field's PropertyChangedEventArgs when a field changes, or when fields come or go.</summary>
        public event EventHandler FieldsChanged;

        protected ImportExportSpecificationBase()
        {
            Fields = new ObservableCollection<IImportExportSpecificationField>();
            Fields.CollectionChanged += FieldsCollectionChanged;
        }

        public string FileName { get; set; }

        public string Name => string.IsNullOrEmpty(FileName) ? string.Empty : Path.GetFileNameWithoutExtension(FileName);

        public FileFormats FileFormat { get; set; }

        public FieldDelimiters FieldDelimiter { get; set; }

        public TextQualifiers TextQualifier { get; set; }

        /// <summary>A delimited file's first line holds the field names.</summary>
        public bool FirstRowContainsFieldNames { get; set; } = true;

        public DateOrders DateOrder { get; set; }

        public string DateDelimiter { get; set; } = "-";

        public string TimeDelimiter { get; set; } = ":";

        public bool FourDigitYears { get; set; } = true;

        public bool LeadingZerosInDates { get; set; } = true;

        public string DecimalSymbol { get; set; } = ".";

        public ObservableCollection<IImportExportSpecificationField> Fields { get; }

        /// <summary>The fields in file order: by Id when delimited, by Start when fixed width.</summary>
        public IImportExportSpecificationField[] OrderedFields()
        {
            return FileFormat == FileFormats.Delimited
                ? Fields.OrderBy(f => f.Id).ToArray()
                : Fields.OrderBy(f => f.Start).ToArray();
        }

        public override string ToString()
        {
            return Name;
        }

        private void FieldsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            foreach (var field in (e.OldItems ?? new IImportExportSpecificationField[0]).OfType<IImportExportSpecificationField>())
            {
                field.PropertyChanged -= FieldPropertyChanged;
            }
            foreach (var field in (e.NewItems ?? new IImportExportSpecificationField[0]).OfType<IImportExportSpecificationField>())
            {
                field.PropertyChanged += FieldPropertyChanged;
            }
            FieldsChanged?.Invoke(this, EventArgs.Empty);
        }

        private void FieldPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            FieldsChanged?.Invoke(sender, e);
        }
    }

    public class ImportSpecification : ImportExportSpecificationBase
    {
        /// <summary>
        /// A delimited specification from the data file's first line: its delimiter, and a field per column named by
        /// that line, carried to the route field of the same name where there is one.
        /// </summary>
        public void InitializeSpecificationFromDataFile(string fileName)
        {
            var firstLine = File.ReadLines(fileName).FirstOrDefault() ?? string.Empty;
            FileFormat = FileFormats.Delimited;
            FieldDelimiter = new[] { FieldDelimiters.Semicolon, FieldDelimiters.Tab, FieldDelimiters.Comma }
                .OrderByDescending(d => firstLine.Count(c => d.Description()[0] == c)).First();
            TextQualifier = firstLine.Contains("\"") ? TextQualifiers.DoubleQuote : TextQualifiers.None;
            FirstRowContainsFieldNames = true;

            var destinationFieldNames = ImportExportFieldHelper.GetDestinationFieldNames(new ClsRouteListItem()).ToList();
            var names = DelimitedLine.Split(firstLine, this);
            Fields.Clear();
            for (int i = 0; i < names.Length; i++)
            {
                Fields.Add(new ImportExportSpecificationField
                {
                    Id = i,
                    FieldName = names[i],
                    DestinationFieldName = destinationFieldNames.FirstOrDefault(n => string.Equals(n, names[i], StringComparison.OrdinalIgnoreCase))
                });
            }
        }
    }

    public class ExportSpecification : ImportExportSpecificationBase
    {
    }
}
