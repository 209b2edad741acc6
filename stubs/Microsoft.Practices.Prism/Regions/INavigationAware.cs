// Stand-in for Prism 4 (Microsoft.Practices.Prism.Regions.INavigationAware / NavigationContext): a view or its
// DataContext that takes part in navigation. NavigationContext names the region and the target of one navigation.
using System;

namespace Microsoft.Practices.Prism.Regions
{
    public interface INavigationAware
    {
        bool IsNavigationTarget(NavigationContext navigationContext);

        void OnNavigatedTo(NavigationContext navigationContext);

        void OnNavigatedFrom(NavigationContext navigationContext);
    }

    public class NavigationContext
    {
        public NavigationContext(IRegion region, Uri uri)
        {
            this.Region = region;
            this.Uri = uri;
        }

        public IRegion Region { get; private set; }

        public Uri Uri { get; private set; }
    }
}
