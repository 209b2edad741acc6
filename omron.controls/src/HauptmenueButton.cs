using System;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace omron.controls
{
    /// <summary>
    /// Schaltfläche des Hauptmenüs: eine von mehreren (gemeinsame Gruppe, genau eine gewählt), ihre
    /// Beschriftung kommt aus den Ressourcen des Moduls (Key), ein Klick führt ButtonClick aus.
    /// </summary>
    public class HauptmenueButton : RadioButton
    {
        private string m_Text;

        public HauptmenueButton()
        {
            GroupName = "Hauptmenue";
            Click += OnButtonClick;
        }

        /// <summary>
        /// Ressourcenschlüssel der Beschriftung.
        /// </summary>
        public string Key { get; set; }

        /// <summary>
        /// Ressourcen des Moduls, aus denen die Beschriftung gelesen wird.
        /// </summary>
        public ResourceManager ResourceManager { get; set; }

        /// <summary>
        /// Wird beim Klick ausgeführt.
        /// </summary>
        public ICommand ButtonClick { get; set; }

        /// <summary>
        /// Beschriftung; ein leerer Text liest sie neu aus den Ressourcen (Key) in der aktuellen UI-Sprache.
        /// </summary>
        public string Text
        {
            get { return m_Text; }
            set
            {
                m_Text = value;
                if (String.IsNullOrEmpty(value) && ResourceManager != null && Key != null)
                {
                    Content = ResourceManager.GetString(Key, System.Threading.Thread.CurrentThread.CurrentUICulture);
                }
                else
                {
                    Content = value;
                }
            }
        }

        private void OnButtonClick(object p_Sender, RoutedEventArgs p_E)
        {
            if (ButtonClick != null && ButtonClick.CanExecute(null))
            {
                ButtonClick.Execute(null);
            }
        }
    }
}
