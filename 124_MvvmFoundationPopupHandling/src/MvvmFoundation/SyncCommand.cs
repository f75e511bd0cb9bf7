/*
 * Adapts a parameterless action and an optional guard to ICommand for WPF bindings. The command
 * parameter is ignored, and a null guard makes CanExecute return true. CanExecuteChanged handlers
 * are hooked straight onto CommandManager.RequerySuggested, so bound controls re-check the guard
 * whenever WPF suggests a requery.
 */
using System;
using System.Windows.Input;

namespace MvvmFoundation
{
    /// <summary>
    /// In-house MvvmFoundation framework: a command that runs its action on the caller's thread.
    /// </summary>
    public class SyncCommand : ICommand
    {
        private readonly Action _execute;
        private readonly Func<bool> _canExecute;

        public SyncCommand(Action execute, Func<bool> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return _canExecute == null || _canExecute();
        }

        public void Execute(object parameter)
        {
            _execute();
        }
    }
}
