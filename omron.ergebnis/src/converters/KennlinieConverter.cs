using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace omron.ergebnis.converters
{
    /// <summary>
    /// Zeichnet eine Kennlinie des Diagramms als Linienzug: Werte[0] die Punkte der Linie, Werte[1] und
    /// Werte[2] Breite und Höhe der Zeichenfläche, alle weiteren Werte die übrigen Kennlinien desselben
    /// Diagramms, damit alle Linien dieselben Achsen (0 bis zum größten Wert) teilen. Y zeigt nach oben.
    /// </summary>
    public class KennlinieConverter : IMultiValueConverter
    {
        public object Convert(object[] p_Werte, Type p_ZielTyp, object p_Parameter, CultureInfo p_Kultur)
        {
            var linie = new PointCollection();
            var punkte = p_Werte.Length > 0 ? p_Werte[0] as IEnumerable<Point> : null;
            if (punkte == null || p_Werte.Length < 3 || !(p_Werte[1] is double) || !(p_Werte[2] is double))
            {
                return linie;
            }
            double breite = (double)p_Werte[1], hoehe = (double)p_Werte[2];
            var alle = p_Werte.Where((p_W, p_I) => p_I == 0 || p_I > 2).OfType<IEnumerable<Point>>().SelectMany(p_P => p_P).ToList();
            double maxX = alle.Count > 0 ? alle.Max(p_P => p_P.X) : 1, maxY = alle.Count > 0 ? alle.Max(p_P => p_P.Y) : 1;
            if (maxX <= 0) maxX = 1;
            if (maxY <= 0) maxY = 1;
            foreach (var punkt in punkte)
            {
                linie.Add(new Point(punkt.X / maxX * breite, hoehe - punkt.Y / maxY * hoehe));
            }
            return linie;
        }

        public object[] ConvertBack(object p_Wert, Type[] p_ZielTypen, object p_Parameter, CultureInfo p_Kultur)
        {
            throw new NotSupportedException();
        }
    }
}
