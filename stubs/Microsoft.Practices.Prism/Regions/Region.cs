// Stand-in for Prism 4 (Microsoft.Practices.Prism.Regions.IRegion / Region / SingleActiveRegion /
// AllActiveRegion): a named place that holds views, of which some are active (shown). Navigation
// (RequestNavigate) finds the target among the region's views by type name or resolves it by name from the
// Unity container, tells the views and their DataContexts (INavigationAware) and activates the target.
// This file needs no PresentationFramework; a host element on screen follows the region through RegionHost.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using Microsoft.Practices.Unity;

namespace Microsoft.Practices.Prism.Regions
{
    public interface IRegion
    {
        string Name { get; set; }

        IEnumerable<object> Views { get; }

        IEnumerable<object> ActiveViews { get; }

        IRegionManager RegionManager { get; set; }

        void Add(object view);

        void Remove(object view);

        void Activate(object view);

        void Deactivate(object view);

        void RequestNavigate(Uri target);
    }

    /// <summary>A region in which any number of views can be active.</summary>
    public class Region : IRegion
    {
        private readonly List<object> m_Views = new List<object>();
        private readonly List<object> m_ActiveViews = new List<object>();

        public string Name { get; set; }

        public IRegionManager RegionManager { get; set; }

        public IEnumerable<object> Views
        {
            get { return this.m_Views.ToArray(); }
        }

        public virtual IEnumerable<object> ActiveViews
        {
            get { return this.m_ActiveViews.ToArray(); }
        }

        /// <summary>Raised after views were added, removed, activated or deactivated (the host follows it).</summary>
        internal event EventHandler Changed;

        public virtual void Add(object view)
        {
            if (view == null)
            {
                throw new ArgumentNullException("view");
            }
            if (IndexOfView(this.m_Views, view) >= 0)
            {
                throw new InvalidOperationException("View already exists in region.");
            }
            this.m_Views.Add(view);
            this.OnChanged();
        }

        public virtual void Remove(object view)
        {
            var index = IndexOfView(this.m_Views, view);
            if (index < 0)
            {
                throw new ArgumentException("The region does not contain the specified view.", "view");
            }
            var activeIndex = IndexOfView(this.m_ActiveViews, view);
            if (activeIndex >= 0)
            {
                this.m_ActiveViews.RemoveAt(activeIndex);
            }
            this.m_Views.RemoveAt(index);
            this.OnChanged();
        }

        public virtual void Activate(object view)
        {
            if (IndexOfView(this.m_Views, view) < 0)
            {
                throw new ArgumentException("The region does not contain the specified view.", "view");
            }
            if (IndexOfView(this.m_ActiveViews, view) < 0)
            {
                this.m_ActiveViews.Add(view);
                this.OnChanged();
            }
        }

        public virtual void Deactivate(object view)
        {
            var index = IndexOfView(this.m_ActiveViews, view);
            if (index >= 0)
            {
                this.m_ActiveViews.RemoveAt(index);
                this.OnChanged();
            }
        }

        public void RequestNavigate(Uri target)
        {
            // As in Prism 4, a navigation requested without a callback reports no failure to its caller.
            try
            {
                this.Navigate(target);
            }
            catch (Exception ex)
            {
                Trace.TraceError("Navigation of region '{0}' to '{1}' failed: {2}", this.Name, target, ex);
            }
        }

        internal void Navigate(Uri target)
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }
            var navigationContext = new NavigationContext(this, target);

            foreach (var activeView in this.ActiveViews)
            {
                InvokeOnNavigationAwareElement(activeView, n => n.OnNavigatedFrom(navigationContext));
            }

            var view = this.LoadContent(navigationContext);
            this.Activate(view);

            InvokeOnNavigationAwareElement(view, n => n.OnNavigatedTo(navigationContext));
        }

        /// <summary>An existing view of the target's type name that accepts the navigation, else a new one from the container.</summary>
        private object LoadContent(NavigationContext navigationContext)
        {
            var contract = GetContract(navigationContext.Uri);

            var candidates = this.Views.Where(v =>
                string.Equals(v.GetType().Name, contract, StringComparison.Ordinal) ||
                string.Equals(v.GetType().FullName, contract, StringComparison.Ordinal));
            foreach (var candidate in candidates)
            {
                var accepts = true;
                InvokeOnNavigationAwareElement(candidate, n => accepts = accepts && n.IsNavigationTarget(navigationContext));
                if (accepts)
                {
                    return candidate;
                }
            }

            var regionManager = this.RegionManager as RegionManager;
            if (regionManager == null)
            {
                throw new InvalidOperationException("The region '" + this.Name + "' belongs to no region manager, so no view can be resolved.");
            }
            var view = regionManager.Container.Resolve<object>(contract);
            if (IndexOfView(this.m_Views, view) < 0)
            {
                this.Add(view);
            }
            return view;
        }

        private static string GetContract(Uri uri)
        {
            var path = uri.IsAbsoluteUri ? uri.AbsolutePath : uri.OriginalString;
            var queryStart = path.IndexOf('?');
            if (queryStart >= 0)
            {
                path = path.Substring(0, queryStart);
            }
            return path.Trim('/');
        }

        /// <summary>Calls the action on the view and on its DataContext where they are INavigationAware.</summary>
        private static void InvokeOnNavigationAwareElement(object item, Action<INavigationAware> invocation)
        {
            var navigationAwareItem = item as INavigationAware;
            if (navigationAwareItem != null)
            {
                invocation(navigationAwareItem);
            }
            var element = item as DependencyObject;
            if (element != null)
            {
                var dataContext = GetDataContext(element) as INavigationAware;
                if (dataContext != null)
                {
                    invocation(dataContext);
                }
            }
        }

        /// <summary>The DataContext of a FrameworkElement or FrameworkContentElement, read without naming
        /// PresentationFramework so that this runs where only WindowsBase exists.</summary>
        private static object GetDataContext(DependencyObject element)
        {
            var dataContextProperty = element.GetType().GetProperty("DataContext", typeof(object));
            return dataContextProperty != null ? dataContextProperty.GetValue(element, null) : null;
        }

        /// <summary>Views are told apart by reference (Mono's DependencyObject has no Equals).</summary>
        internal static int IndexOfView(IEnumerable<object> views, object view)
        {
            var index = 0;
            foreach (var item in views)
            {
                if (ReferenceEquals(item, view))
                {
                    return index;
                }
                index++;
            }
            return -1;
        }

        protected void OnChanged()
        {
            var handler = this.Changed;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        protected IList<object> ActiveViewList
        {
            get { return this.m_ActiveViews; }
        }
    }

    /// <summary>A region with at most one active view (ContentControl and Selector hosts).</summary>
    public class SingleActiveRegion : Region
    {
        public override void Activate(object view)
        {
            var currentActive = this.ActiveViews.FirstOrDefault();
            if (currentActive != null && currentActive != view && IndexOfView(this.Views, view) >= 0)
            {
                this.ActiveViewList.RemoveAt(0);
            }
            base.Activate(view);
        }
    }

    /// <summary>A region whose views are all active (ItemsControl hosts).</summary>
    public class AllActiveRegion : Region
    {
        public override IEnumerable<object> ActiveViews
        {
            get { return this.Views; }
        }

        public override void Deactivate(object view)
        {
            throw new InvalidOperationException("Deactivation is not possible in this type of region.");
        }
    }
}
