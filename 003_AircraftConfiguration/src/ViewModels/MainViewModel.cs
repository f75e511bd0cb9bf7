/*
 * Top-level view model. Here it only picks the aircraft configuration view model from the injected
 * collection as the first screen; the as cast yields null if that type is not in the collection.
 */
using MvvmFoundation;

namespace AircraftConfiguration.ViewModels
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
      CurrentViewModel = ViewModels.GetViewModel(typeof(AircraftConfigurationViewModel)) as AircraftConfigurationViewModel;
    }

    public override void TearDownViewModel()
    {
    }
  }
}
