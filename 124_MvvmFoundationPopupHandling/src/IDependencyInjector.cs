namespace MvvmFoundation.PopupHandling
{
    /// <summary>
    /// A module container that also registers the module's popup handler.
    /// </summary>
    public interface IDependencyInjector : MvvmFoundation.IDependencyInjector
    {
        void PerformPopupInjection();
    }
}
