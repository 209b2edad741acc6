// Stand-in for Prism 4 (the region adapters and region behaviours of Microsoft.Practices.Prism.Regions): makes an
// element with prism:RegionManager.RegionName the host of a region. The host joins the region manager set on it
// or on an element above it (RegionManager.SetRegionManager) once it is loaded or on RegionManager.UpdateRegions,
// and leaves it when none is found any more. The host shows the region: a ContentControl shows the active view,
// a Selector (TabControl...) holds all views with the active one selected, another ItemsControl holds all views.
// Only this file needs PresentationFramework.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Microsoft.Practices.Prism.Regions
{
    internal sealed class RegionHost
    {
        private static readonly ConditionalWeakTable<DependencyObject, RegionHost> s_Hosts = new ConditionalWeakTable<DependencyObject, RegionHost>();
        private static readonly List<WeakReference> s_HostElements = new List<WeakReference>();

        private readonly WeakReference m_Element;
        private readonly Region m_Region;
        private IRegionManager m_AttachedRegionManager;
        private bool m_Syncing;

        private RegionHost(DependencyObject element, string regionName)
        {
            this.m_Element = new WeakReference(element);
            this.m_Region = CreateRegion(element);
            this.m_Region.Name = regionName;
            this.m_Region.Changed += (s, e) => this.SyncHost();

            var selector = element as Selector;
            if (selector != null)
            {
                selector.SelectionChanged += this.OnSelectionChanged;
            }
            var frameworkElement = element as FrameworkElement;
            if (frameworkElement != null)
            {
                frameworkElement.Loaded += (s, e) => this.TryRegisterRegion();
            }
        }

        internal static void OnRegionNameSet(DependencyObject element, string regionName)
        {
            RegionHost host;
            if (string.IsNullOrEmpty(regionName))
            {
                return;
            }
            if (s_Hosts.TryGetValue(element, out host))
            {
                throw new InvalidOperationException("The region name of a region host cannot be changed: " + host.m_Region.Name);
            }
            host = new RegionHost(element, regionName);
            s_Hosts.Add(element, host);
            lock (s_HostElements)
            {
                s_HostElements.Add(new WeakReference(element));
            }
            host.TryRegisterRegion();
        }

        internal static void UpdateAll()
        {
            List<DependencyObject> elements;
            lock (s_HostElements)
            {
                s_HostElements.RemoveAll(w => !w.IsAlive);
                elements = s_HostElements.Select(w => w.Target as DependencyObject).Where(e => e != null).ToList();
            }
            foreach (var element in elements)
            {
                RegionHost host;
                if (s_Hosts.TryGetValue(element, out host))
                {
                    host.TryRegisterRegion();
                }
            }
        }

        private static Region CreateRegion(DependencyObject element)
        {
            // Selectors get a SingleActiveRegion here, while the Prism 4 SelectorRegionAdapter
            // creates a plain Region and keeps its active views in step with the selection.
            if (element is ContentControl || element is Selector)
            {
                return new SingleActiveRegion();
            }
            if (element is ItemsControl)
            {
                return new AllActiveRegion();
            }
            throw new InvalidOperationException("No region host is known for the type " + element.GetType() + " (ContentControl, Selector or ItemsControl).");
        }

        /// <summary>Joins the region manager found on the element or above it, leaving the previous one.</summary>
        private void TryRegisterRegion()
        {
            var element = this.m_Element.Target as DependencyObject;
            if (element == null)
            {
                return;
            }
            var regionManager = FindRegionManager(element);
            if (regionManager == this.m_AttachedRegionManager)
            {
                return;
            }
            if (this.m_AttachedRegionManager != null)
            {
                this.m_AttachedRegionManager.Regions.Remove(this.m_Region.Name);
                this.m_AttachedRegionManager = null;
            }
            if (regionManager != null)
            {
                regionManager.Regions.Add(this.m_Region);
                this.m_AttachedRegionManager = regionManager;
            }
        }

        private static IRegionManager FindRegionManager(DependencyObject element)
        {
            while (element != null)
            {
                var regionManager = RegionManager.GetRegionManager(element);
                if (regionManager != null)
                {
                    return regionManager;
                }
                var parent = LogicalTreeHelper.GetParent(element);
                if (parent == null && (element is Visual || element is Visual3D))
                {
                    parent = VisualTreeHelper.GetParent(element);
                }
                element = parent;
            }
            return null;
        }

        /// <summary>Brings the host element in line with the region's views and active view.</summary>
        private void SyncHost()
        {
            var element = this.m_Element.Target as DependencyObject;
            if (element == null || this.m_Syncing)
            {
                return;
            }
            this.m_Syncing = true;
            try
            {
                // As the Prism 4 ContentControl and Selector adapters do: a view added while none is active becomes active.
                if (this.m_Region is SingleActiveRegion && !this.m_Region.ActiveViews.Any() && this.m_Region.Views.Any())
                {
                    this.m_Region.Activate(this.m_Region.Views.First());
                }

                var contentControl = element as ContentControl;
                if (contentControl != null)
                {
                    // Content already on the host is overwritten without a check here; the Prism 4
                    // ContentControl adapter throws InvalidOperationException when the host's
                    // Content is already set or bound.
                    contentControl.Content = this.m_Region.ActiveViews.FirstOrDefault();
                    return;
                }

                var itemsControl = (ItemsControl)element;
                var views = this.m_Region.Views.ToList();
                // Items that are not views of the region are dropped here, whereas the Prism 4
                // ItemsControl adapter first adds an ItemsControl's existing items to the region
                // as views and then binds ItemsSource to the region's views.
                foreach (var item in itemsControl.Items.Cast<object>().ToList())
                {
                    if (Region.IndexOfView(views, item) < 0)
                    {
                        itemsControl.Items.Remove(item);
                    }
                }
                for (var i = 0; i < views.Count; i++)
                {
                    var index = itemsControl.Items.IndexOf(views[i]);
                    if (index != i)
                    {
                        if (index >= 0)
                        {
                            itemsControl.Items.RemoveAt(index);
                        }
                        itemsControl.Items.Insert(i, views[i]);
                    }
                }

                var selector = element as Selector;
                if (selector != null)
                {
                    selector.SelectedItem = this.m_Region.ActiveViews.FirstOrDefault();
                }
            }
            finally
            {
                this.m_Syncing = false;
            }
        }

        /// <summary>A view the user selects in a Selector host becomes the region's active view.</summary>
        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.m_Syncing || e.OriginalSource != sender)
            {
                return;
            }
            var selector = (Selector)sender;
            var selected = selector.SelectedItem;
            if (selected != null && Region.IndexOfView(this.m_Region.Views, selected) >= 0)
            {
                this.m_Region.Activate(selected);
            }
        }
    }
}
