using System;
using System.Windows.Input;

namespace CYNENOR.LiveBid.Bidder.Commands
{
    /// <summary>
    /// Command built from an action and its condition. Asking CanExecute again after the condition
    /// changed raises CanExecuteChanged, so a bound button follows it.
    /// </summary>
    public class DelegateCommand : ICommand
    {
        private readonly Action<object> execute;
        private readonly Func<object, bool> canExecute;
        private bool? lastCanExecute;

        public event EventHandler CanExecuteChanged;

        public DelegateCommand(Action<object> execute, Func<object, bool> canExecute)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public bool CanExecute(object parameter)
        {
            bool result = canExecute(parameter);
            bool changed = lastCanExecute.HasValue && lastCanExecute.Value != result;
            lastCanExecute = result;
            if (changed)
            {
                CanExecuteChanged?.Invoke(this, EventArgs.Empty);
            }
            return result;
        }

        public void Execute(object parameter)
        {
            execute(parameter);
        }
    }
}
