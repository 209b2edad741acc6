// Stand-in for Prism 4 (Microsoft.Practices.Prism.Regions.IRegionManager / RegionManager): keeps the regions by
// name, fills a region with the views registered for it (RegisterViewWithRegion, also for regions that appear
// later) and navigates a region by name. Its static members are the attached properties of the region hosts
// (RegionName, RegionManager) and UpdateRegions, which lets hosts join or leave a region manager.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using Microsoft.Practices.Unity;

namespace Microsoft.Practices.Prism.Regions
{
    public interface IRegionManager
    {
        /// <summary>
        /// Typed here as the concrete RegionCollection, while Prism 4 declares this property as the
        /// IRegionCollection interface.
        /// </summary>
        RegionCollection Regions { get; }

        IRegionManager RegisterViewWithRegion(string regionName, Func<object> getContentDelegate);

        void RequestNavigate(string regionName, string source);
    }

    public class RegionManager : IRegionManager
    {
        public static readonly DependencyProperty RegionNameProperty = DependencyProperty.RegisterAttached(
            "RegionName", typeof(string), typeof(RegionManager), new PropertyMetadata(OnSetRegionNameCallback));

        public static readonly DependencyProperty RegionManagerProperty = DependencyProperty.RegisterAttached(
            "RegionManager", typeof(IRegionManager), typeof(RegionManager), new PropertyMetadata(null));

        private readonly IUnityContainer m_Container;
        private readonly RegionCollection m_Regions;
        private readonly Dictionary<string, List<Func<object>>> m_RegisteredContent = new Dictionary<string, List<Func<object>>>();
        private readonly ConditionalWeakTable<IRegion, object> m_PopulatedRegions = new ConditionalWeakTable<IRegion, object>();

        /// <summary>
        /// This stub requires a Unity container and throws on null, while Prism 4's RegionManager
        /// is constructed without arguments.
        /// </summary>
        public RegionManager(IUnityContainer container)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }
            this.m_Container = container;
            this.m_Regions = new RegionCollection(this);
        }

        /// <summary>The container navigation resolves its targets from (by name, as object).</summary>
        internal IUnityContainer Container
        {
            get { return this.m_Container; }
        }

        public RegionCollection Regions
        {
            get { return this.m_Regions; }
        }

        public static void SetRegionName(DependencyObject regionTarget, string regionName)
        {
            if (regionTarget == null)
            {
                throw new ArgumentNullException("regionTarget");
            }
            regionTarget.SetValue(RegionNameProperty, regionName);
        }

        public static string GetRegionName(DependencyObject regionTarget)
        {
            if (regionTarget == null)
            {
                throw new ArgumentNullException("regionTarget");
            }
            return regionTarget.GetValue(RegionNameProperty) as string;
        }

        public static void SetRegionManager(DependencyObject target, IRegionManager value)
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }
            target.SetValue(RegionManagerProperty, value);
        }

        public static IRegionManager GetRegionManager(DependencyObject target)
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }
            return target.GetValue(RegionManagerProperty) as IRegionManager;
        }

        /// <summary>Every region host looks for its region manager again (joins it, or leaves the one it had).</summary>
        public static void UpdateRegions()
        {
            RegionHost.UpdateAll();
        }

        private static void OnSetRegionNameCallback(DependencyObject element, DependencyPropertyChangedEventArgs args)
        {
            RegionHost.OnRegionNameSet(element, args.NewValue as string);
        }

        public IRegionManager RegisterViewWithRegion(string regionName, Func<object> getContentDelegate)
        {
            if (getContentDelegate == null)
            {
                throw new ArgumentNullException("getContentDelegate");
            }
            List<Func<object>> contentList;
            if (!this.m_RegisteredContent.TryGetValue(regionName, out contentList))
            {
                contentList = new List<Func<object>>();
                this.m_RegisteredContent[regionName] = contentList;
            }
            contentList.Add(getContentDelegate);

            if (this.m_Regions.ContainsRegionWithName(regionName))
            {
                this.m_Regions[regionName].Add(getContentDelegate());
            }
            return this;
        }

        public void RequestNavigate(string regionName, string source)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            // As in Prism 4, navigating a region that does not exist (yet) does nothing.
            if (this.m_Regions.ContainsRegionWithName(regionName))
            {
                this.m_Regions[regionName].RequestNavigate(new Uri(source, UriKind.RelativeOrAbsolute));
            }
        }

        /// <summary>A region that joins this manager receives the views registered for its name.</summary>
        internal void AutoPopulate(IRegion region)
        {
            object populated;
            if (this.m_PopulatedRegions.TryGetValue(region, out populated))
            {
                return;
            }
            this.m_PopulatedRegions.Add(region, region);
            List<Func<object>> contentList;
            if (this.m_RegisteredContent.TryGetValue(region.Name, out contentList))
            {
                foreach (var getContent in contentList.ToArray())
                {
                    var view = getContent();
                    if (Region.IndexOfView(region.Views, view) < 0)
                    {
                        region.Add(view);
                    }
                }
            }
        }
    }

    /// <summary>The regions of one region manager, by name.</summary>
    public class RegionCollection : IEnumerable<IRegion>
    {
        private readonly RegionManager m_RegionManager;
        private readonly Dictionary<string, IRegion> m_Regions = new Dictionary<string, IRegion>();

        internal RegionCollection(RegionManager regionManager)
        {
            this.m_RegionManager = regionManager;
        }

        public IRegion this[string regionName]
        {
            get
            {
                IRegion region;
                if (!this.m_Regions.TryGetValue(regionName, out region))
                {
                    throw new KeyNotFoundException("The region manager does not contain the " + regionName + " region.");
                }
                return region;
            }
        }

        public bool ContainsRegionWithName(string regionName)
        {
            return this.m_Regions.ContainsKey(regionName);
        }

        public void Add(IRegion region)
        {
            if (region == null)
            {
                throw new ArgumentNullException("region");
            }
            if (region.Name == null)
            {
                throw new InvalidOperationException("The region name cannot be null.");
            }
            if (this.m_Regions.ContainsKey(region.Name))
            {
                throw new ArgumentException("Region with the given name is already registered: " + region.Name);
            }
            this.m_Regions.Add(region.Name, region);
            region.RegionManager = this.m_RegionManager;
            this.m_RegionManager.AutoPopulate(region);
        }

        public bool Remove(string regionName)
        {
            IRegion region;
            if (!this.m_Regions.TryGetValue(regionName, out region))
            {
                return false;
            }
            this.m_Regions.Remove(regionName);
            region.RegionManager = null;
            return true;
        }

        public IEnumerator<IRegion> GetEnumerator()
        {
            return this.m_Regions.Values.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
