// Stand-in for Prism 4 (Microsoft.Practices.Prism.Modularity.IModule): a module of the program; the start
// creates each module and calls Initialize, where it registers its types and views.
namespace Microsoft.Practices.Prism.Modularity
{
    public interface IModule
    {
        void Initialize();
    }
}
