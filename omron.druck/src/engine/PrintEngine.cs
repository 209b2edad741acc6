using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;
using omron.contracts.druck;
using omron.contracts.services;
using PrintResource = omron.druck.resources.PrintEngine;

namespace omron.druck.engine
{
    /// <summary>
    /// Die Druckmaschine der Oberfläche: die Galnelio.Druck-Engine mit den Schriften, Pinseln, dem
    /// Seitenkopf (Titel, Projekt, Logo) und den Tabellen, die PrintRangeMain braucht. Alle Maße in mm.
    /// Ein Druckauftrag je Instanz (die Engine sammelt die hinzugefügten Bereiche).
    /// </summary>
    public class PrintEngine : Galnelio.Druck.PrintEngine, IPrintEngine
    {
        #region Attribute

        private const float c_Kopfhoehe = 14;
        private const float c_Zeilenrand = 0.8f;

        private readonly IVerwaltungsService m_VerwaltungsService;

        private readonly Font m_FontText = new Font("Arial", 9);
        private readonly Font m_FontTextBold = new Font("Arial", 9, FontStyle.Bold);
        private readonly Font m_FontHeadlineSub = new Font("Arial", 11, FontStyle.Bold);
        private readonly Font m_FontHeadline = new Font("Arial", 14, FontStyle.Bold);
        private readonly Pen m_PenStandard = new Pen(Color.Black, 0.2f);
        private readonly Pen m_PenTabelle = new Pen(Color.Gray, 0.1f);
        private readonly Brush m_BrushTabellenkopf = new SolidBrush(Color.Gainsboro);
        private Bitmap m_Logo;

        #endregion

        #region Properties

        public Font FontText { get { return m_FontText; } }
        public Font FontTextBold { get { return m_FontTextBold; } }
        public Font FontHeadlineSub { get { return m_FontHeadlineSub; } }
        public Brush BrushText { get { return Brushes.Black; } }
        public Brush BrushError { get { return Brushes.Red; } }
        public Pen PenStandard { get { return m_PenStandard; } }

        #endregion

        /// <summary>
        /// Produkt und Version in der Fußzeile sind die des gestarteten Programms; gedruckt wird auf den
        /// Standarddrucker des Systems.
        /// </summary>
        public PrintEngine(IVerwaltungsService p_VerwaltungsService)
            : base(Produkt(), Programm().GetName().Version, false)
        {
            m_VerwaltungsService = p_VerwaltungsService;
            DefaultPrinter = new PrinterSettings().PrinterName;
        }

        private static Assembly Programm()
        {
            return Assembly.GetEntryAssembly() ?? typeof(PrintEngine).Assembly;
        }

        private static string Produkt()
        {
            var produkt = (AssemblyProductAttribute)Attribute.GetCustomAttribute(Programm(), typeof(AssemblyProductAttribute));
            return produkt != null ? produkt.Product : Programm().GetName().Name;
        }

        public void addPrintRange(IPrintRange p_PrintRange)
        {
            var range = p_PrintRange as Galnelio.Druck.PrintRange;
            if (range == null)
            {
                throw new ArgumentException("Der Druckbereich ist kein Galnelio.Druck.PrintRange.", "p_PrintRange");
            }
            addPrintRage(range);
        }

        public void startPrinting(bool p_PrintPreview)
        {
            startPrinting(null, PrintResource.AusdruckTitel, false, p_PrintPreview);
        }

        /// <summary>
        /// Seitenkopf: Titel und Projektname links, Logo rechts, darunter eine Linie. Gibt den Bereich
        /// unter dem Kopf zurück.
        /// </summary>
        public override RectangleF doPrintFrame()
        {
            RectangleF bereich = PrintingArea;

            Bitmap logo = m_Logo ?? (m_Logo = PrintResource.omronlogo);
            float logoBreite = 0;
            if (logo != null)
            {
                logoBreite = c_Kopfhoehe * logo.Width / logo.Height;
                doPrintImage(logo, bereich.Right - logoBreite, bereich.Top, logoBreite, c_Kopfhoehe);
            }

            var textBereich = new RectangleF(bereich.X, bereich.Top, bereich.Width - logoBreite - 2, c_Kopfhoehe);
            doPrintText(PrintResource.AusdruckTitel, m_FontHeadline, BrushText, textBereich, Alignment.LeftTop);
            string projektname = m_VerwaltungsService.LadeProjektnamen();
            if (!string.IsNullOrEmpty(projektname))
            {
                doPrintText(string.Format("{0}: {1}", PrintResource.Projekt, projektname), m_FontText, BrushText, textBereich, Alignment.LeftBottom);
            }
            doPrintLine(m_PenStandard, bereich.Left, bereich.Top + c_Kopfhoehe + 1, bereich.Right, bereich.Top + c_Kopfhoehe + 1);

            float kopf = c_Kopfhoehe + 6;
            return new RectangleF(bereich.X, bereich.Y + kopf, bereich.Width, bereich.Height - kopf);
        }

        /// <summary>
        /// Zweispaltige Tabelle (Bezeichnung, Wert) unter einer Titelzeile ab p_Y. Ist r_LastKey gesetzt,
        /// geht es mit dieser Zeile weiter. Passt eine Zeile nicht mehr über p_Bottom, merkt sich
        /// r_LastKey sie und r_Drucken bleibt true; ist die Tabelle fertig, ist r_LastKey leer und
        /// r_Drucken false. Gibt die Höhe unter der letzten gedruckten Zeile zurück.
        /// </summary>
        public float doPrintTable(float p_Y, Dictionary<string, string> p_Felder, string p_Titel, float p_Bottom, ref bool r_Drucken, ref string r_LastKey)
        {
            var felder = p_Felder.ToDictionary(f => f.Key, f => new List<string> { f.Value });
            return doPrintTable(p_Y, felder, new List<string> { p_Titel }, new[] { 0.5f }, p_Bottom, ref r_Drucken, ref r_LastKey);
        }

        /// <summary>
        /// Mehrspaltige Tabelle: p_Kopf nennt die Spalten (die erste über den Bezeichnungen), jede Zeile
        /// trägt ihre Werte je Spalte. Umbruch und Fortsetzung wie bei der zweispaltigen Tabelle.
        /// </summary>
        public float doPrintTable(float p_Y, Dictionary<string, List<string>> p_Felder, List<string> p_Kopf, float p_Bottom, ref bool r_Drucken, ref string r_LastKey)
        {
            int werte = Math.Max(1, p_Kopf.Count - 1);
            var spalten = new float[werte];
            for (int i = 0; i < werte; i++)
            {
                spalten[i] = 0.6f / werte;
            }
            return doPrintTable(p_Y, p_Felder, p_Kopf, spalten, p_Bottom, ref r_Drucken, ref r_LastKey);
        }

        private float doPrintTable(float p_Y, Dictionary<string, List<string>> p_Felder, List<string> p_Kopf, float[] p_Spalten, float p_Bottom, ref bool r_Drucken, ref string r_LastKey)
        {
            RectangleF bereich = PrintingArea;
            float h = p_Y;

            // Breiten: die Bezeichnungen bekommen, was die Wertespalten übrig lassen
            var breiten = new List<float> { bereich.Width * (1 - p_Spalten.Sum()) };
            breiten.AddRange(p_Spalten.Select(s => bereich.Width * s));

            List<string> kopf = p_Kopf.ToList();
            if (!string.IsNullOrEmpty(r_LastKey))
            {
                kopf[0] = string.Format("{0}{1}", kopf[0], PrintResource.Fortgesetzt);
            }
            // Eine Titelzeile ohne Spaltenköpfe geht über die ganze Breite
            List<float> kopfBreiten = kopf.Count == 1 ? new List<float> { bereich.Width } : breiten;

            List<string> zeilen = p_Felder.Keys.ToList();
            int start = string.IsNullOrEmpty(r_LastKey) ? 0 : Math.Max(0, zeilen.IndexOf(r_LastKey));

            float kopfHoehe = Zeilenhoehe(kopf, kopfBreiten, m_FontTextBold);
            float ersteZeile = start < zeilen.Count ? Zeilenhoehe(Zeile(zeilen[start], p_Felder), breiten, m_FontText) : 0;
            if (h + kopfHoehe + ersteZeile > p_Bottom)
            {
                // nicht einmal der Kopf mit einer Zeile passt
                if (start < zeilen.Count)
                {
                    r_LastKey = zeilen[start];
                    r_Drucken = true;
                    return h;
                }
            }
            doPrintRectangle(m_BrushTabellenkopf, bereich.X, h, bereich.Width, kopfHoehe);
            DruckeZeile(kopf, kopfBreiten, m_FontTextBold, bereich.X, h, kopfHoehe);
            h += kopfHoehe;

            for (int i = start; i < zeilen.Count; i++)
            {
                List<string> zeile = Zeile(zeilen[i], p_Felder);
                float zeilenhoehe = Zeilenhoehe(zeile, breiten, m_FontText);
                if (h + zeilenhoehe > p_Bottom)
                {
                    // PrintArea ist zuende
                    r_LastKey = zeilen[i];
                    r_Drucken = true;
                    return h;
                }
                DruckeZeile(zeile, breiten, m_FontText, bereich.X, h, zeilenhoehe);
                h += zeilenhoehe;
            }

            r_LastKey = string.Empty;
            r_Drucken = false;
            return h;
        }

        private static List<string> Zeile(string p_Key, Dictionary<string, List<string>> p_Felder)
        {
            var zeile = new List<string> { p_Key };
            zeile.AddRange(p_Felder[p_Key]);
            return zeile;
        }

        private float Zeilenhoehe(List<string> p_Zellen, List<float> p_Breiten, Font p_Font)
        {
            float hoehe = 0;
            for (int i = 0; i < p_Zellen.Count && i < p_Breiten.Count; i++)
            {
                hoehe = Math.Max(hoehe, MeasureString(p_Zellen[i] ?? string.Empty, p_Font, p_Breiten[i] - 2 * c_Zeilenrand).Height);
            }
            return hoehe + 2 * c_Zeilenrand;
        }

        private void DruckeZeile(List<string> p_Zellen, List<float> p_Breiten, Font p_Font, float p_X, float p_Y, float p_Hoehe)
        {
            float x = p_X;
            for (int i = 0; i < p_Zellen.Count && i < p_Breiten.Count; i++)
            {
                var zelle = new RectangleF(x + c_Zeilenrand, p_Y + c_Zeilenrand, p_Breiten[i] - 2 * c_Zeilenrand, p_Hoehe - 2 * c_Zeilenrand);
                doPrintText(p_Zellen[i], p_Font, BrushText, zelle, Alignment.LeftTop);
                x += p_Breiten[i];
            }
            doPrintLine(m_PenTabelle, p_X, p_Y + p_Hoehe, x, p_Y + p_Hoehe);
        }
    }
}
