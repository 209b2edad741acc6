/*
 * A trigger action that passes the trigger's parameter to the bound Command and runs Execute only
 * when CanExecute accepts that same parameter. Command must be set before the trigger fires.
 */
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Input;

namespace omron.common.attached {
    public sealed class InvokeParametrizedCommandAction : TriggerAction<DependencyObject> {

        public static readonly DependencyProperty CommandProperty =
      DependencyProperty.Register("Command", typeof(ICommand), typeof(InvokeParametrizedCommandAction), new PropertyMetadata(null));

        public ICommand Command {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        protected override void Invoke(object parameter) {
            if (Command.CanExecute(parameter))
                Command.Execute(parameter);
        }
    }
}
