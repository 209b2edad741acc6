// Stand-in for Prism 4 (Microsoft.Practices.Prism.Events.CompositePresentationEvent<TPayload>): the base of all
// events of the program. Subscribe(action) keeps only a weak reference to the subscriber as Prism 4 does (a
// subscriber that was garbage collected receives nothing more); Publish calls the subscribers on the
// publisher's thread.
using System;
using System.Reflection;

namespace Microsoft.Practices.Prism.Events
{
    /// <summary>
    /// Only this Subscribe overload and Publish are given here; Prism 4 also takes thread options,
    /// filters and strong references, and offers Unsubscribe and Contains.
    /// </summary>
    public class CompositePresentationEvent<TPayload> : EventBase
    {
        public SubscriptionToken Subscribe(Action<TPayload> action)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }
            return this.InternalSubscribe(new EventSubscription<TPayload>(new DelegateReference(action, false)));
        }

        public virtual void Publish(TPayload payload)
        {
            this.InternalPublish(payload);
        }
    }

    public class EventSubscription<TPayload> : IEventSubscription
    {
        private readonly DelegateReference m_ActionReference;

        /// <summary>
        /// No filter is kept and the reference's delegate type is not checked, unlike Prism 4,
        /// whose EventSubscription throws ArgumentException when the reference does not hold an
        /// Action of TPayload.
        /// </summary>
        public EventSubscription(DelegateReference actionReference)
        {
            this.m_ActionReference = actionReference;
        }

        public SubscriptionToken SubscriptionToken { get; set; }

        public Action<object[]> GetExecutionStrategy()
        {
            var action = this.m_ActionReference.Target as Action<TPayload>;
            if (action == null)
            {
                return null;
            }
            return arguments =>
            {
                var argument = default(TPayload);
                if (arguments != null && arguments.Length > 0 && arguments[0] != null)
                {
                    argument = (TPayload)arguments[0];
                }
                action(argument);
            };
        }
    }

    /// <summary>Holds a delegate strongly, or only its target weakly so that the subscriber can be collected.</summary>
    public class DelegateReference
    {
        private readonly Delegate m_Delegate;
        private readonly WeakReference m_WeakReference;
        private readonly MethodInfo m_Method;
        private readonly Type m_DelegateType;

        public DelegateReference(Delegate @delegate, bool keepReferenceAlive)
        {
            if (@delegate == null)
            {
                throw new ArgumentNullException("delegate");
            }
            if (keepReferenceAlive || @delegate.Target == null)
            {
                this.m_Delegate = @delegate;
            }
            else
            {
                this.m_WeakReference = new WeakReference(@delegate.Target);
                this.m_Method = @delegate.Method;
                this.m_DelegateType = @delegate.GetType();
            }
        }

        public Delegate Target
        {
            get
            {
                if (this.m_Delegate != null)
                {
                    return this.m_Delegate;
                }
                var target = this.m_WeakReference.Target;
                if (target == null)
                {
                    return null;
                }
                return Delegate.CreateDelegate(this.m_DelegateType, target, this.m_Method);
            }
        }
    }
}
