// Stand-in for System.Windows.Interactivity (Blend SDK) TriggerAction / TriggerAction<T>: an action attached to
// one element (AssociatedObject) that a trigger invokes with the trigger's parameter while it is enabled.
using System;

namespace System.Windows.Interactivity
{
    /// <summary>
    /// This stub derives straight from DependencyObject, while the Blend SDK's TriggerAction
    /// derives from Animatable and implements IAttachedObject.
    /// </summary>
    public abstract class TriggerAction : DependencyObject
    {
        public static readonly DependencyProperty IsEnabledProperty =
            DependencyProperty.Register("IsEnabled", typeof(bool), typeof(TriggerAction), new PropertyMetadata(true));

        /// <summary>
        /// The constraint stays in a private field, while the Blend SDK exposes it to subclasses as
        /// a protected virtual AssociatedObjectTypeConstraint property.
        /// </summary>
        private readonly Type m_AssociatedObjectTypeConstraint;
        private DependencyObject m_AssociatedObject;

        internal TriggerAction(Type associatedObjectTypeConstraint)
        {
            this.m_AssociatedObjectTypeConstraint = associatedObjectTypeConstraint;
        }

        public bool IsEnabled
        {
            get { return (bool)this.GetValue(IsEnabledProperty); }
            set { this.SetValue(IsEnabledProperty, value); }
        }

        protected DependencyObject AssociatedObject
        {
            get { return this.m_AssociatedObject; }
        }

        public void Attach(DependencyObject dependencyObject)
        {
            if (dependencyObject == this.m_AssociatedObject)
            {
                return;
            }
            if (this.m_AssociatedObject != null)
            {
                throw new InvalidOperationException("Cannot host an instance of a TriggerAction in multiple places.");
            }
            if (dependencyObject != null && !this.m_AssociatedObjectTypeConstraint.IsInstanceOfType(dependencyObject))
            {
                throw new InvalidOperationException("The action cannot be attached to an object of type " + dependencyObject.GetType() + ".");
            }
            this.m_AssociatedObject = dependencyObject;
            this.OnAttached();
        }

        public void Detach()
        {
            this.OnDetaching();
            this.m_AssociatedObject = null;
        }

        /// <summary>Called by a trigger: invokes the action if it is attached and enabled.</summary>
        internal void CallInvoke(object parameter)
        {
            if (this.IsEnabled && this.m_AssociatedObject != null)
            {
                this.Invoke(parameter);
            }
        }

        protected abstract void Invoke(object parameter);

        protected virtual void OnAttached()
        {
        }

        protected virtual void OnDetaching()
        {
        }
    }

    public abstract class TriggerAction<T> : TriggerAction where T : DependencyObject
    {
        protected TriggerAction()
            : base(typeof(T))
        {
        }

        protected new T AssociatedObject
        {
            get { return (T)base.AssociatedObject; }
        }
    }
}
