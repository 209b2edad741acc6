using System;
using System.Windows.Input;

namespace omron.common {

    /// <summary>
    /// This class allows delegating the commanding logic to methods passed as parameters,
    /// and enables a View to bind commands to objects that are not part of the element tree.
    /// </summary>
    public class DelegateCommand : ICommand {
        private Func<bool> m_CanExecute;
        private Action m_Execute;

        /// <summary>
        /// Constructor - used basicly when the command is trivial and execute should not be prohobited
        /// </summary>
        /// <param name="p_Execute">via lambda operator</param>
        public DelegateCommand(Action p_Execute)
            : this(p_Execute, () => true) //designated constructor
        {
        }


        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="p_Execute">via lambda operator</param>
        /// <param name="p_CanExecute">via lambda operator</param>
        public DelegateCommand(Action p_Execute, Func<bool> p_CanExecute) {
            m_Execute = p_Execute;
            m_CanExecute = p_CanExecute;
        }


        /// <summary>
        /// A null predicate counts as always executable. The parameter is ignored.
        /// </summary>
        public bool CanExecute(object parameter) {
            return ((m_CanExecute == null) || m_CanExecute());
        }


        /// <summary>
        /// Listeners hook into CommandManager.RequerySuggested, so WPF re-queries CanExecute on its
        /// own input events. Changes made outside the UI need
        /// CommandManager.InvalidateRequerySuggested.
        /// </summary>
        public event EventHandler CanExecuteChanged {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        /// <summary>
        /// Throws NullReferenceException if the command was constructed with a null action.
        /// </summary>
        public void Execute(object parameter) {
            m_Execute();
        }

    } //class
} //ns
