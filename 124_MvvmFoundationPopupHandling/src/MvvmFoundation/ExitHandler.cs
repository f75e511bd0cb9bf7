namespace MvvmFoundation
{
    public delegate void ExitEventHandler(object sender);

    /// <summary>
    /// Lets a module's view model ask whoever shows the module (the child window's owner) to close it.
    /// </summary>
    public class ExitHandler
    {
        public event ExitEventHandler Exit;

        public void RaiseExit(object sender)
        {
            Exit?.Invoke(sender);
        }
    }
}
