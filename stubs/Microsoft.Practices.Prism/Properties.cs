// Stand-in for Prism 4: maps the XAML namespace the views use (xmlns:prism) to the region types,
// so that prism:RegionManager.RegionName can be set on region hosts in XAML.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://www.codeplex.com/prism", "Microsoft.Practices.Prism.Regions")]
