namespace MvvmFoundation
{
    /// <summary>
    /// In-house MvvmFoundation framework: bindable object whose properties are named by expressions.
    /// </summary>
    public abstract class NotifyPropertyChanged : AbstractObservableObject
    {
    }
}
