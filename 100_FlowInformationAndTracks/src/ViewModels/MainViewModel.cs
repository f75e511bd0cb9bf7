/*
 * Main view model whose only job is to make the feature view model the current one.
 */
using MvvmFoundation;

namespace FlowInformationAndTracks.ViewModels
{
  internal class MainViewModel : AbstractMainViewModel
  {
    public MainViewModel(ViewModelCollection viewModels) : base(viewModels)
    {
    }

    public override void BuildUpViewModel()
    {
    }

    public override void SetInitialViewModel()
    {
      // The as cast yields null if the looked-up entry is not that type.
      CurrentViewModel = ViewModels.GetViewModel(typeof(FlowInformationAndTracksViewModel)) as FlowInformationAndTracksViewModel;
    }

    public override void TearDownViewModel()
    {
    }
  }
}
