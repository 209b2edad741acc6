using omron.contracts.viewmodels;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace omron.verwaltung.attached
{
    /// <summary>
    /// Verwaltet gruppierte Menüelemente
    /// </summary>
    public static class MenuItemAttached
    {
        #region Dependency Property

        /// <summary>
        /// Schlüsselwort der Dependency Property
        /// </summary>
        public static readonly DependencyProperty GroupNameProperty = DependencyProperty.RegisterAttached("GroupName", typeof(string), typeof(MenuItemAttached), new UIPropertyMetadata(string.Empty, OnGroupNameChanged));
        /// <summary>
        /// Liest den assoziierten Gruppennamen.
        /// </summary>
        /// <param name="p_Obj">Das aktuelle Element.</param>
        /// <returns>Der Gruppenname.</returns>
        public static object GetGroupName(DependencyObject p_Obj){
            return p_Obj.GetValue(GroupNameProperty);
        }

        /// <summary>
        /// Ändert den assoziierten Gruppennamen.
        /// </summary>
        /// <param name="p_Obj">Das aktuelle Element.</param>
        /// <param name="p_Value">Der Gruppenname.</param>
        public static void SetGroupName(DependencyObject p_Obj, string p_Value)
        {
            p_Obj.SetValue(GroupNameProperty, p_Value);
        }

        #endregion

        #region Eventhandling

        /// <summary>
        /// Behandelt das Changed-Ereignis des Gruppennamens.
        /// </summary>
        /// <param name="p_Obj">Das betroffene Element.</param>
        /// <param name="p_E">Die Ereignisparameter.</param>
        private static void OnGroupNameChanged(DependencyObject p_Obj, DependencyPropertyChangedEventArgs p_E)
        {
            // Only MenuItems take part. Setting the property on other elements has no effect here.
            MenuItem menuItem = p_Obj as MenuItem;

            if (menuItem != null)
            {
                string oldName = p_E.OldValue.ToString();
                string newName = p_E.NewValue.ToString();

                // The item leaves its old group first, so it is never listed in two groups.
                if (!string.IsNullOrEmpty(oldName))
                {
                    Remove(oldName, menuItem);
                }

                if (!string.IsNullOrEmpty(newName))
                {
                    // The item whose Tag is a culture view model matching the current UI culture
                    // starts checked.
                    ICultureInfoVm citeminfo = menuItem.Tag as ICultureInfoVm;
                    if (citeminfo != null && 
                        citeminfo.IetfLanguageTag.Equals(System.Threading.Thread.CurrentThread.CurrentUICulture.IetfLanguageTag))
                    {
                        // This is set before Add subscribes MenuItemChecked on this item.
                        menuItem.IsChecked = true;
                    }

                    Add(newName, menuItem);
                }
            }
        }

        #endregion

        #region Items verwalten

        /// <summary>
        /// Dictionary der bekannten Elemente nach Gruppen sortiert.
        /// </summary>
        private static Dictionary<string, List<MenuItem>> Items = new Dictionary<string, List<MenuItem>>();

        /// <summary>
        /// Entfernt ein Item aus der internen Liste.
        /// </summary>
        /// <param name="p_Group">Der Gruppenname unter welchem das Item verwaltet wird.</param>
        /// <param name="p_Item">Das zu entfernende Item.</param>
        private static void Remove(string p_Group, MenuItem p_Item)
        {
            // Unknown groups and unlisted items are ignored, so a repeated removal does nothing.
            if (!Items.ContainsKey(p_Group))
            {
                return;
            }

            if (!Items[p_Group].Contains(p_Item))
            {
                return;
            }

            Items[p_Group].Remove(p_Item);

            p_Item.Checked -= new RoutedEventHandler(MenuItemChecked);

            // Empty groups are dropped. Items holds strong references, so a MenuItem stays
            // referenced here until its group name is cleared or changed.
            if (Items[p_Group].Count == 0)
            {
                Items.Remove(p_Group);
            }
        }

        /// <summary>
        /// Fügt dem internen Dictionary ein Element hinzu.
        /// </summary>
        /// <param name="p_Group">Der Gruppenname unter welchem das Item verwaltet werden soll.</param>
        /// <param name="p_Item">Das hinzuzufügende Item.</param>
        private static void Add(string p_Group, MenuItem p_Item)
        {
            if (!Items.ContainsKey(p_Group))
            {
                Items.Add(p_Group, new List<MenuItem>());
            }

            if (!Items[p_Group].Contains(p_Item))
            {
                Items[p_Group].Add(p_Item);
            }

            p_Item.Checked += new RoutedEventHandler(MenuItemChecked);
        }

        #endregion

        #region Handling

        /// <summary>
        /// Behandelt das Checked-Ereignis der Menuelemente und deaktiviert die zur Gruppe gehörenden Elemente.
        /// </summary>
        /// <param name="p_Sender">Das auslösende Element.</param>
        /// <param name="p_E">Die Ereignisparameter.</param>
        private static void MenuItemChecked(object p_Sender, RoutedEventArgs p_E)
        {
            // OriginalSource is used rather than the sender because Checked bubbles, so a handler
            // can fire for a nested item. The group is taken from the item actually checked.
            MenuItem item = p_E.OriginalSource as MenuItem;
            string group = GetGroupName(item).ToString();

            // Items without a group name read as an empty string, which is never registered, so
            // they end here.
            if (!Items.ContainsKey(group))
            {
                return;
            }

            foreach (MenuItem currentItem in Items[group])
            {
                if (currentItem != item)
                {
                    // Unchecking raises Unchecked, not Checked, so this loop does not re-enter the
                    // handler.
                    currentItem.IsChecked = false;
                }
            }
        }

        #endregion
    }
}
