/*
 * Shows one CSV file as a grid item in the data editor. The constructor settles once whether the
 * file may be edited and feeds that single flag to both the header and the BasicGrid it creates.
 * ReadData overrides the base class hook and loads the rows through CsvFileReader, using the user
 * and feature settings carried by the specification.
 */
using System.Windows.Controls;
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.View;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASErrorHandling;
using System.IO;
using SelnoTix.DataEditor.ViewModel.Validation;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.DataEditor.ViewModel.DataEditorItems
{
    public class BasicDataEditorItemViewModel : DataEditorItemViewModel
    {
        public BasicDataEditorItemViewModel(DataEditorItemSpecification specification)
            : base(specification)
        {
            // Editing survives only if the specification allows it and, when feature settings
            // exist, they also allow CSV editing for this file name; null FeaturesSettings leaves
            // the specification's flag as it is.
            bool allowEdit = Specification.AllowEdit;
            if (allowEdit && specification.FeaturesSettings != null && !specification.FeaturesSettings.IsDataEditorCsvEditable(specification.FileName.FileName))
            {
                allowEdit = false;
            }

            // The header gets the read-only flag exactly when editing ended up disallowed, so the
            // header and the grid always agree.
            this.Header = this.GetHeader(specification.FileName.FileName, !allowEdit);

            // Sorting is always on, whether or not editing is allowed.
            bool allowSorting = true;
            UserControl content = this.CreateContent(allowEdit, allowSorting);
            Content = content;
        }
        
        private UserControl CreateContent(bool isDataEditable, bool allowSorting)
        {
            return new BasicGrid(isDataEditable, allowSorting);
        }

        protected override IPPS8DataSet ReadData()
        {
            return CreateData(this.Specification.FileName);
        }

        private IPPS8DataSet CreateData(ASFileName fileName)
        {
            // A missing file, or one whose text is empty, yields null instead of a data set; a
            // file holding only whitespace is not empty and still goes to the CSV reader.
            if (!fileName.Exists)
            {
                return null;
            }

            if (string.IsNullOrEmpty(File.ReadAllText(fileName.Path)))
            {
                return null;
            }

            CsvFileReader csvFileReader = new CsvFileReader(this.Specification.User, this.Specification.FeaturesSettings);
            return csvFileReader.ReadCsvData(fileName, true);
        }
    }
}
