// Stand-in for Prism 4 (Microsoft.Practices.Prism.Events.EventBase): keeps the subscriptions of one event
// and hands a payload to every subscriber that is still alive, in the order they subscribed.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.Prism.Events
{
    public abstract class EventBase
    {
        private readonly List<IEventSubscription> m_Subscriptions = new List<IEventSubscription>();

        protected SubscriptionToken InternalSubscribe(IEventSubscription eventSubscription)
        {
            if (eventSubscription == null)
            {
                throw new ArgumentNullException("eventSubscription");
            }
            eventSubscription.SubscriptionToken = new SubscriptionToken();
            lock (this.m_Subscriptions)
            {
                this.m_Subscriptions.Add(eventSubscription);
            }
            return eventSubscription.SubscriptionToken;
        }

        protected void InternalPublish(params object[] arguments)
        {
            foreach (var executionStrategy in this.PruneAndReturnStrategies())
            {
                executionStrategy(arguments);
            }
        }

        /// <summary>Subscriptions whose subscriber was collected are dropped; the rest give their strategies.</summary>
        private List<Action<object[]>> PruneAndReturnStrategies()
        {
            var strategies = new List<Action<object[]>>();
            lock (this.m_Subscriptions)
            {
                for (var i = this.m_Subscriptions.Count - 1; i >= 0; i--)
                {
                    var strategy = this.m_Subscriptions[i].GetExecutionStrategy();
                    if (strategy == null)
                    {
                        this.m_Subscriptions.RemoveAt(i);
                    }
                    else
                    {
                        strategies.Insert(0, strategy);
                    }
                }
            }
            return strategies;
        }
    }

    public interface IEventSubscription
    {
        SubscriptionToken SubscriptionToken { get; set; }

        /// <summary>The action that delivers the payload, or null when the subscriber is gone.</summary>
        Action<object[]> GetExecutionStrategy();
    }

    public class SubscriptionToken
    {
    }
}
