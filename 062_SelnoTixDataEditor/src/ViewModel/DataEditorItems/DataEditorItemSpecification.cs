/*
 * Holds what a data editor item needs: user, file, requested editability and feature settings, set
 * once in the constructor and exposed read-only.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.DataEditor.ViewModel.DataEditorItems
{
    public class DataEditorItemSpecification
    {
        public DataEditorItemSpecification(IUser user, ASFileName fileName, bool allowEdit, FeaturesSettings featuresSettings)
        {
            User = user;
            FileName = fileName;
            AllowEdit = allowEdit;
            FeaturesSettings = featuresSettings;
        }

        public bool AllowEdit { get; }

        /// <summary>
        /// May be null; the item view model then skips its per-file editability check.
        /// </summary>
        public FeaturesSettings FeaturesSettings { get; }

        public IUser User { get; }

        public ASFileName FileName { get; }
    }
}
