// Stand-in for the Infragistics WPF chart (Infragistics.Windows.Chart): only the members omron.ergebnis
// calls. XamChart draws its axes, scatter lines and scatter points itself from the series' DataSource
// (items with the properties named in DataMapping, e.g. "ValueX = X; ValueY = Y").
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Infragistics.Windows.Chart
{
    public enum ChartType { ScatterLine, ScatterPoint }

    public enum AxisType { PrimaryX, PrimaryY }

    public enum MarginType { Auto, Percent }

    public class Label
    {
        /// <summary>Composite format of the axis tick labels, e.g. "{0}V".</summary>
        public string Format { get; set; }
    }

    public class Axis
    {
        public AxisType AxisType { get; set; }
        public Label Label { get; set; }
    }

    public class Legend
    {
        public Brush BorderBrush { get; set; }
        public Thickness BorderThickness { get; set; }
        public MarginType MarginType { get; set; }
        public Thickness Margin { get; set; }
    }

    public class Series
    {
        public string Label { get; set; }
        public ChartType ChartType { get; set; }
        public double StrokeThickness { get; set; }
        public Brush Fill { get; set; }
        public IEnumerable DataSource { get; set; }
        public string DataMapping { get; set; }

        /// <summary>Reads the points of the data source through the property names of DataMapping.</summary>
        internal List<Point> GetPoints()
        {
            var punkte = new List<Point>();
            if (DataSource == null) return punkte;
            string nameX = "X", nameY = "Y";
            foreach (var teil in (DataMapping ?? string.Empty).Split(';'))
            {
                var paar = teil.Split('=');
                if (paar.Length != 2) continue;
                if (paar[0].Trim() == "ValueX") nameX = paar[1].Trim();
                if (paar[0].Trim() == "ValueY") nameY = paar[1].Trim();
            }
            foreach (var item in DataSource)
            {
                if (item == null) continue;
                var typ = item.GetType();
                var px = typ.GetProperty(nameX);
                var py = typ.GetProperty(nameY);
                if (px == null || py == null) continue;
                punkte.Add(new Point(Convert.ToDouble(px.GetValue(item, null), CultureInfo.InvariantCulture),
                                     Convert.ToDouble(py.GetValue(item, null), CultureInfo.InvariantCulture)));
            }
            return punkte;
        }
    }

    public class XamChart : Control
    {
        private readonly ObservableCollection<Axis> m_Axes = new ObservableCollection<Axis>();
        private readonly ObservableCollection<Series> m_Series = new ObservableCollection<Series>();

        public XamChart()
        {
            // Only adding or removing series or axes triggers a redraw here; changing a series'
            // DataSource, DataMapping, Fill or other properties afterwards does not, so the chart
            // shows the new values only at its next render.
            m_Series.CollectionChanged += (s, e) => InvalidateVisual();
            m_Axes.CollectionChanged += (s, e) => InvalidateVisual();
        }

        /// <summary>
        /// The Legend object and its brush, thickness, margin type and margin are stored but never
        /// read by OnRender, which always draws its own legend at 70 % of the width with one
        /// coloured box and label per series, whereas the Infragistics chart lays out and styles
        /// its legend from these settings.
        /// </summary>
        public Legend Legend { get; set; }
        public ObservableCollection<Axis> Axes { get { return m_Axes; } }
        public ObservableCollection<Series> Series { get { return m_Series; } }

        protected override void OnRender(DrawingContext p_Dc)
        {
            base.OnRender(p_Dc);
            double breite = ActualWidth, hoehe = ActualHeight;
            if (breite <= 0 || hoehe <= 0) return;
            var alle = m_Series.Select(s => s.GetPoints()).ToList();
            var punkte = alle.SelectMany(p => p).ToList();
            Brush vorder = Foreground ?? Brushes.Black;
            var typeface = new Typeface("Arial");
            // Plot area: left and bottom margins for tick labels, right part for the legend.
            Rect flaeche = new Rect(50, 10, Math.Max(1, breite * 0.7 - 60), Math.Max(1, hoehe - 40));
            p_Dc.DrawRectangle(null, new Pen(vorder, 1), flaeche);
            if (punkte.Count == 0) return;
            double minX = Math.Min(0, punkte.Min(p => p.X)), maxX = punkte.Max(p => p.X);
            double minY = Math.Min(0, punkte.Min(p => p.Y)), maxY = punkte.Max(p => p.Y);
            if (maxX <= minX) maxX = minX + 1;
            if (maxY <= minY) maxY = minY + 1;
            Func<Point, Point> abb = p => new Point(flaeche.Left + (p.X - minX) / (maxX - minX) * flaeche.Width,
                                                     flaeche.Bottom - (p.Y - minY) / (maxY - minY) * flaeche.Height);
            Func<AxisType, string> format = t =>
            {
                var achse = m_Axes.FirstOrDefault(a => a.AxisType == t);
                return achse != null && achse.Label != null && achse.Label.Format != null ? achse.Label.Format : "{0}";
            };
            Action<string, Point> text = (s, p) => p_Dc.DrawText(new FormattedText(s, CultureInfo.CurrentUICulture,
                FlowDirection.LeftToRight, typeface, 10, vorder), p);
            for (int i = 0; i <= 4; i++)
            {
                double x = minX + (maxX - minX) * i / 4, y = minY + (maxY - minY) * i / 4;
                text(string.Format(CultureInfo.CurrentUICulture, format(AxisType.PrimaryX), Math.Round(x)), new Point(abb(new Point(x, minY)).X - 10, flaeche.Bottom + 4));
                text(string.Format(CultureInfo.CurrentUICulture, format(AxisType.PrimaryY), Math.Round(y, 1)), new Point(2, abb(new Point(minX, y)).Y - 6));
            }
            for (int s = 0; s < m_Series.Count; s++)
            {
                var serie = m_Series[s];
                var pen = new Pen(serie.Fill ?? vorder, serie.StrokeThickness > 0 ? serie.StrokeThickness : 1);
                var liste = alle[s];
                if (serie.ChartType == ChartType.ScatterLine)
                    for (int i = 1; i < liste.Count; i++) p_Dc.DrawLine(pen, abb(liste[i - 1]), abb(liste[i]));
                else
                    foreach (var p in liste) p_Dc.DrawEllipse(serie.Fill ?? vorder, null, abb(p), 3, 3);
                // Legend: one line per series with its colour and label.
                var pos = new Point(breite * 0.7, 14 + s * 16);
                p_Dc.DrawRectangle(serie.Fill ?? vorder, null, new Rect(pos.X, pos.Y + 2, 10, 8));
                text(serie.Label ?? string.Empty, new Point(pos.X + 14, pos.Y));
            }
        }
    }
}
