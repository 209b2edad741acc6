// Nur für die Tests unter Mono: Mono hat weder PresentationCore noch PresentationFramework. Die Typen, die die
// ViewModels auf den getesteten Wegen laden, stehen hier unter ihren WPF-Namen; GeneratorTests leitet die Suche nach
// beiden Assemblies auf diese Assembly um. ListCollectionView verhält sich wie die WPF-Ansicht (erstes Element
// aktuell, Sortieren und Refresh melden CurrentChanged, Wechsel nur bei neuer Position).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace System.Windows.Data
{
    public class ListCollectionView : CollectionView
    {
        public ListCollectionView(IList p_Liste) : base(p_Liste) { }
    }

    /// <summary>
    /// Keeps its own filtered and sorted snapshot of the source plus a cursor into it; the source
    /// is read only when Baue runs, so later changes to it stay invisible until Refresh.
    /// </summary>
    public class CollectionView : ICollectionView
    {
        private readonly IEnumerable m_Quelle;
        private readonly SortDescriptionCollection m_Sortierung = new SortDescriptionCollection();
        private List<object> m_Ansicht = new List<object>();
        private Predicate<object> m_Filter;
        /// <summary>
        /// -1 means before the first item; valid positions run from -1 to the snapshot count, where
        /// the count means after the last.
        /// </summary>
        private int m_Position = -1;

        public CollectionView(IEnumerable p_Liste)
        {
            m_Quelle = p_Liste;
            ((INotifyCollectionChanged)m_Sortierung).CollectionChanged += (p_S, p_E) => Refresh();
            Baue();
            // No events fire here, as nothing can be subscribed during construction; an empty
            // source leaves the position at -1.
            if (m_Ansicht.Count > 0) m_Position = 0;
        }

        private void Baue()
        {
            // The filter lambda reads m_Filter when enumerated, which happens at the ToList below.
            IEnumerable<object> l_Liste = m_Quelle.Cast<object>().Where(p_O => m_Filter == null || m_Filter(p_O));
            IOrderedEnumerable<object> l_Sortiert = null;
            foreach (SortDescription l_S in m_Sortierung)
            {
                // Each sort key is read by reflection from the named property of the item's
                // runtime type; the first description becomes OrderBy, later ones ThenBy in the
                // order added, so Name then Id sorts by Name and breaks ties by Id.
                Func<object, object> l_Wert = p_O => p_O.GetType().GetProperty(l_S.PropertyName).GetValue(p_O, null);
                if (l_Sortiert == null)
                    l_Sortiert = l_S.Direction == ListSortDirection.Ascending ? l_Liste.OrderBy(l_Wert, Comparer<object>.Default) : l_Liste.OrderByDescending(l_Wert, Comparer<object>.Default);
                else
                    l_Sortiert = l_S.Direction == ListSortDirection.Ascending ? l_Sortiert.ThenBy(l_Wert, Comparer<object>.Default) : l_Sortiert.ThenByDescending(l_Wert, Comparer<object>.Default);
            }
            // Without any sort description the filtered source order is kept.
            m_Ansicht = (l_Sortiert ?? l_Liste).ToList();
        }

        public void Refresh()
        {
            // The current item is remembered before rebuilding and found again by IndexOf; if it
            // was filtered out, the first item becomes current, or -1 when nothing is left. With
            // a, b, c and b current, a filter dropping b makes a current.
            object l_Aktuell = CurrentItem;
            if (CurrentChanging != null) CurrentChanging(this, new CurrentChangingEventArgs(false));
            Baue();
            int l_Index = l_Aktuell == null ? -1 : m_Ansicht.IndexOf(l_Aktuell);
            m_Position = l_Index >= 0 ? l_Index : (m_Ansicht.Count > 0 ? 0 : -1);
            // Reset is raised before CurrentChanged, so listeners see the new contents before they
            // read the current item.
            if (CollectionChanged != null) CollectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
            if (CurrentChanged != null) CurrentChanged(this, EventArgs.Empty);
        }

        public bool MoveCurrentToPosition(int p_Position)
        {
            // Both -1 and the count are accepted as before-first and after-last; anything outside
            // throws.
            if (p_Position < -1 || p_Position > m_Ansicht.Count) throw new ArgumentOutOfRangeException("p_Position");
            if (p_Position != m_Position)
            {
                if (CurrentChanging != null) CurrentChanging(this, new CurrentChangingEventArgs(false));
                m_Position = p_Position;
                if (CurrentChanged != null) CurrentChanged(this, EventArgs.Empty);
            }
            // False at -1 or the count, and also when the item at that position is null.
            return CurrentItem != null;
        }

        public bool MoveCurrentTo(object p_Item)
        {
            // An item not in the snapshot gives -1, so the cursor moves before the first item and
            // false comes back instead of an exception.
            return MoveCurrentToPosition(m_Ansicht.IndexOf(p_Item));
        }

        /// <summary>
        /// Next and Previous clamp at the count and -1, so repeated calls past either end stay
        /// there; Last on an empty view goes to -1.
        /// </summary>
        public bool MoveCurrentToFirst() { return MoveCurrentToPosition(m_Ansicht.Count > 0 ? 0 : -1); }
        public bool MoveCurrentToLast() { return MoveCurrentToPosition(m_Ansicht.Count - 1); }
        public bool MoveCurrentToNext() { return MoveCurrentToPosition(Math.Min(m_Position + 1, m_Ansicht.Count)); }
        public bool MoveCurrentToPrevious() { return MoveCurrentToPosition(Math.Max(m_Position - 1, -1)); }

        /// <summary>
        /// Null for both out-of-range positions, so callers cannot tell these apart from a null
        /// item.
        /// </summary>
        public object CurrentItem { get { return m_Position >= 0 && m_Position < m_Ansicht.Count ? m_Ansicht[m_Position] : null; } }
        public int CurrentPosition { get { return m_Position; } }
        public bool IsCurrentAfterLast { get { return m_Position >= m_Ansicht.Count; } }
        public bool IsCurrentBeforeFirst { get { return m_Position < 0; } }
        public bool IsEmpty { get { return m_Ansicht.Count == 0; } }
        public bool Contains(object p_Item) { return m_Ansicht.Contains(p_Item); }
        public bool CanFilter { get { return true; } }
        public bool CanSort { get { return true; } }
        public bool CanGroup { get { return false; } }
        public CultureInfo Culture { get; set; }
        /// <summary>
        /// Setting the filter rebuilds at once, even when the same predicate is set again.
        /// </summary>
        public Predicate<object> Filter { get { return m_Filter; } set { m_Filter = value; Refresh(); } }
        /// <summary>
        /// Grouping is not offered: CanGroup is false and both group members return null.
        /// </summary>
        public ObservableCollection<GroupDescription> GroupDescriptions { get { return null; } }
        public ReadOnlyObservableCollection<object> Groups { get { return null; } }
        public SortDescriptionCollection SortDescriptions { get { return m_Sortierung; } }
        public IEnumerable SourceCollection { get { return m_Quelle; } }
        public IDisposable DeferRefresh() { throw new NotSupportedException(); }
        /// <summary>
        /// Enumeration walks a copy of the snapshot, so a Refresh during a foreach does not break
        /// the loop.
        /// </summary>
        public IEnumerator GetEnumerator() { return m_Ansicht.ToList().GetEnumerator(); }

        public event EventHandler CurrentChanged;
        public event CurrentChangingEventHandler CurrentChanging;
        public event NotifyCollectionChangedEventHandler CollectionChanged;
    }
}

namespace System.Windows.Media
{
    public struct Color
    {
        public byte A, R, G, B;
        /// <summary>
        /// Alpha is always 255, so every color made here is fully opaque.
        /// </summary>
        public static Color FromRgb(byte p_R, byte p_G, byte p_B) { return new Color { A = 255, R = p_R, G = p_G, B = p_B }; }
    }

    public static class Colors
    {
        public static Color Red { get { return Color.FromRgb(255, 0, 0); } }
    }

    public abstract class Brush
    {
    }

    public class SolidColorBrush : Brush
    {
        public SolidColorBrush(Color p_Color) { Color = p_Color; }
        public Color Color { get; private set; }
    }
}

namespace System.Windows.Controls
{
    // Nur als Typen geladen (Basis und Felder der Views), nie benutzt.
    public class UserControl { }
    public class TabItem { }
    public class TabControl { }
    public class ComboBox { }
}
