using System;
using System.Windows.Input;

namespace omron.common {

    /// <summary>
    /// This class allows delegating the commanding logic to methods passed as parameters,
    /// and enables a View to bind commands to objects that are not part of the element tree.
    /// </summary>
    public class DelegateCommand<T> : ICommand {
        private Func<T, bool> m_CanExecute;
        private Action<T> m_Execute;

        /// <summary>
        /// Constructor - used basicly when the command is trivial and execute should not be prohobited
        /// </summary>
        /// <param name="p_Execute">via lambda operator</param>
        public DelegateCommand(Action<T> p_Execute)
            : this(p_Execute, (T o) => true) //designated constructor
        {
        }


        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="p_Execute">via lambda operator</param>
        /// <param name="p_CanExecute">via lambda operator</param>
        public DelegateCommand(Action<T> p_Execute, Func<T, bool> p_CanExecute) {
            m_Execute = p_Execute;
            m_CanExecute = p_CanExecute;
        }


        public bool CanExecute(object parameter) {
            // A parameter that is not a T, including null for reference types, disables the
            // command. A null predicate enables it for any parameter.
            return ((m_CanExecute == null) || (parameter is T ? m_CanExecute((T)parameter) : false));
        }


        public event EventHandler CanExecuteChanged {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        /// <summary>
        /// The cast throws InvalidCastException when the parameter is not a T, and a null parameter
        /// throws when T is a value type.
        /// </summary>
        public void Execute(object parameter) {
            m_Execute((T)parameter);
        }

    } //class
} //ns
