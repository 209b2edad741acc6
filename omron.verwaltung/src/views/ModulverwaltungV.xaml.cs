/*
 * Code-behind for the Modulverwaltung view; both constructors end up only loading the XAML layout,
 * and neither sets a DataContext here.
 */
using System.Windows.Controls;
using Microsoft.Practices.Unity;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "Modulverwaltung"-View.
    /// </summary>
    public partial class ModulverwaltungV
    {
        #region Konstruktoren
        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public ModulverwaltungV()
        {
            // Builds the controls declared in the XAML; the container constructor reaches this
            // through this().
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public ModulverwaltungV(IUnityContainer p_Container) : this()
        {         
     
        }
        #endregion Konstruktoren
        
    }
}
