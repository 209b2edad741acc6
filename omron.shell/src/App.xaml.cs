using System.Windows;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.services;
using omron.contracts.splash;
using omron.shell.views;

namespace omron.shell
{
    /// <summary>
    /// Start des Programms: Container, Hauptfenster mit seinen Regionen, Module, Einstellungen.
    /// </summary>
    public partial class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            Bootstrapper bootstrapper = new Bootstrapper();
            bootstrapper.ConfigureContainer();
            IUnityContainer container = bootstrapper.Container;

            // Das Hauptfenster entsteht vor den Modulen: die Mitteilung (omron.mitteilung) braucht MainWindow, und
            // die Regionen nehmen die Ansichten auf, sobald die Module sie anmelden.
            container.RegisterType<IShell, Shell>(new ContainerControlledLifetimeManager());
            Shell shell = (Shell)container.Resolve<IShell>();
            MainWindow = shell;
            RegionManager.SetRegionManager(shell, container.Resolve<IRegionManager>());
            RegionManager.UpdateRegions();

            bootstrapper.InitializeModules(Bootstrapper.Module);
            container.Resolve<IShellService>().LoadKonfiguration();

            container.Resolve<IShell>().Show();
        }
    }
}
