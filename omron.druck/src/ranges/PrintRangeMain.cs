/*
 * Lays out the main pages of a PV design report: project site data, total yield, one module table
 * per sub-array, and for each inverter wiring its result tables and per-MPPT diagrams. The
 * constructor loads the site, the sub-arrays, the wiring combinations and the yield once. reset()
 * then combines the *Vorgabe flags with the Allow* checks to decide which sections run. m_Print
 * starts false, so nothing prints until reset() has run. Each print() call passes the frame area
 * to DoPrint, which runs the sections in a fixed order and shrinks the area by reference. A
 * section that runs out of room returns false and records where to resume, and the next page picks
 * up there.
 */
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.druck;
using omron.contracts.enums;
using omron.contracts.models;
using omron.contracts.services;
using omron.druck.resources;
using Galnelio.Druck;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using Galnelio.Auslegung;
using Galnelio.Auslegung.Kombination;
using Galnelio.Interface.Elektrik;
using System.Globalization;
using System.Threading;
using Kombination = Galnelio.Auslegung.Kombination;
using PrintResource = omron.druck.resources.PrintEngine;
using PrintEngine = omron.druck.engine.PrintEngine;
using PrintRange = Galnelio.Druck.PrintRange;

namespace omron.druck.ranges
{
    /// <summary>
    /// Page range driven by the print framework through hasMorePages, print and reset. All
    /// continuation state lives in the m_Print*, *LastKey and index fields, so one instance prints
    /// one report at a time.
    /// </summary>
    public class PrintRangeMain : PrintRange, IPrintRangeMain
    {
        #region Attribute

        private const bool c_PrintVorgabe = true;

        /// <summary>
        /// The services are injected once. The constructor loads most data through them, and the
        /// print methods call several of them again on every page.
        /// </summary>
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IDruckService m_DruckService;
        private readonly IGeneratorService m_GeneratorService;
        private readonly IErgebnisOberflaecheService m_ErgebnisOberflaecheService;
        private readonly IStandortService m_StandortService;

        #endregion

        #region Member

        /// <summary>
        /// True from reset() until DoPrint reports that every enabled section is finished.
        /// hasMorePages and print both read it.
        /// </summary>
        private bool m_Print;

        /// <summary>
        /// True while the site section still has output pending. Its last key is empty for a fresh
        /// start, holds the table key where doPrintTable stopped, or holds "meldung" when only the
        /// notice is left.
        /// </summary>
        private bool m_PrintProjektdaten;
        private string m_ProjektdatenLastKey = String.Empty;

        private bool m_PrintGeneratordaten;
        private string m_GeneratordatenLastKey = String.Empty;
        /// <summary>
        /// Position in the key-sorted sub-array list where the generator section resumes on the
        /// next page.
        /// </summary>
        private int m_GeneratorGenerator;

        private bool m_PrintVerschaltung;
        private string m_VerschaltungLastKey = String.Empty;
        private int m_Kombination;
        /// <summary>
        /// Index into the wiring list where the wiring section resumes. m_VerschaltungCounter is
        /// the 1-based number shown in wiring headlines. It grows only when a wiring finishes
        /// completely, so wirings with zero copies leave no gap in the numbering.
        /// </summary>
        private int m_Verschaltung;
        private int m_VerschaltungCounter = 1;

        /// <summary>
        /// Per-wiring sub-table flags. The wiring loop sets them back to true whenever a new wiring
        /// starts without any continuation marker, and each one turns false once its table is done.
        /// </summary>
        private bool m_PrintVerschaltungsergebnis = true;
        private string m_VerschaltungsergebnisLastKey = String.Empty;

        private bool m_PrintTeilgeneratorergebnis = true;
        private string m_TeilgeneratorergebnisLastKey = String.Empty;

        private bool m_PrintWechselrichterdaten = true;
        private string m_WechselrichterdatenLastKey = String.Empty;

        /// <summary>
        /// Whether the diagram pairs of the current wiring are still pending. m_Diagramm is the
        /// MPPT index to resume at after a page break inside the diagrams.
        /// </summary>
        private bool m_PrintDiagramme;
        private int m_Diagramm;

        /// <summary>
        /// m_ErtragLastKey is "header" only when the yield headline did not fit.
        /// m_PrintGesamtertrag and m_GesamtertragLastKey track the yield table itself through
        /// doPrintTable.
        /// </summary>
        private bool m_PrintErtrag;
        private string m_ErtragLastKey = String.Empty;

        private bool m_PrintGesamtertrag;
        private string m_GesamtertragLastKey = String.Empty;

        /// <summary>
        /// Sub-arrays ordered by ascending key. This stays null when the service returns null or an
        /// empty dictionary, and AllowGeneratordatenDrucken then keeps the generator section off.
        /// </summary>
        private readonly Dictionary<int, ITeilgenerator> m_SortedTeilgeneratoren;
        private readonly IGeneratorStandort m_GeneratorStandort;
        /// <summary>
        /// Wiring combinations from the design result. This stays null when the result call fails
        /// or has no data, which disables the wiring section.
        /// </summary>
        private readonly List<Data> m_Kombinationen;
        /// <summary>
        /// Site master data paired with its raw climate data. When this is null the project section
        /// is disabled.
        /// </summary>
        private readonly Tuple<IStandortM, IRohdatenM> m_Standort;
        private readonly IErtrag m_Ertrag;
        private readonly IKategorieM m_Kategorie;

        #endregion

        #region Properties

        /// <summary>
        /// Die Engine, die diesen Bereich druckt (addPrintRange bindet ihn an sie), mit Schriften und Tabellen.
        /// </summary>
        private new PrintEngine PrintEngine { get { return (PrintEngine)base.PrintEngine; } }

        /// <summary>
        /// Caller choices per section. They default to false, so a section prints only when its
        /// property is set and its Allow* check passes at reset().
        /// </summary>
        public bool PrintProjektdatenVorgabe { get; set; }
        public bool PrintGeneratordatenVorgabe { get; set; }
        public bool PrintAuslegungVorgabe { get; set; }
        public bool PrintErtragVorgabe { get; set; }

        #endregion

        /// <summary>
        /// Loads all report data eagerly. Each lookup that fails leaves its field null instead of
        /// throwing, and the Allow* checks read those nulls later.
        /// </summary>
        public PrintRangeMain(IVerwaltungsService p_VerwaltungsService,
            IDruckService p_DruckService,
            IGeneratorService p_GeneratorService,
            IErgebnisOberflaecheService p_ErgebnisOberflaecheService,
            IStandortService p_StandortService)
        {
            m_VerwaltungsService = p_VerwaltungsService;
            m_DruckService = p_DruckService;
            m_GeneratorService = p_GeneratorService;
            m_ErgebnisOberflaecheService = p_ErgebnisOberflaecheService;
            m_StandortService = p_StandortService;

            Dictionary<int, ITeilgenerator> teilgeneratoren = m_VerwaltungsService.GetTeilgeneratoren();
            if (teilgeneratoren != null && teilgeneratoren.Count > 0)
            {
                // The sorted copy makes ElementAt(i) in DoPrintGeneratordaten walk the sub-arrays
                // in ascending key order across pages.
                m_SortedTeilgeneratoren = teilgeneratoren.OrderBy(tg => tg.Key)
                                                         .ToDictionary(kvp => kvp.Key, kvp => kvp.Value); ;
            }

            m_GeneratorStandort = m_VerwaltungsService.LadeGeneratorStandort();

            // Only Daten is null-checked. The answer object itself is used directly.
            IAntwortObjekt<DataList> kombinationen = m_ErgebnisOberflaecheService.GetVerschaltungsErgebnis();
            if (kombinationen.Erfolgreich && kombinationen.Daten != null)
            {
                m_Kombinationen = kombinationen.Daten.getKombinationen();
            }

            // The stored site id from LadeStandort is turned into full site and raw data by the
            // print service.
            IAntwortObjekt<Tuple<IStandortM, IRohdatenM>> standort = m_DruckService.GetStandort(m_VerwaltungsService.LadeStandort());
            if (standort.Erfolgreich && standort.Daten != null)
            {
                m_Standort = standort.Daten;

                // The country lookup runs only once the site is known. m_Kategorie can still stay
                // null when the site loads but the lookup fails; AllowProjektdatenDrucken then
                // returns true and the country is printed empty.
                IAntwortObjekt<IKategorieM> kategorie = m_StandortService.GetLandByKategorieId(m_Standort.Item1.KategorieId);
                if (kategorie.Erfolgreich)
                {
                    m_Kategorie = kategorie.Daten;
                }
            }

            // An existing yield result is reused when present. Otherwise it is calculated here.
            // Either way, a failed answer leaves m_Ertrag null and switches the yield section off.
            IAntwortObjekt<IErtrag> ertrag = m_ErgebnisOberflaecheService.HasErtrag() ? m_ErgebnisOberflaecheService.GetErtag() : m_ErgebnisOberflaecheService.CalcErtrag();
            if (ertrag.Erfolgreich && ertrag.Daten != null)
            {
                m_Ertrag = ertrag.Daten;
            }
        }

        /// <summary>
        /// The framework asks for another page as long as any section is still pending.
        /// </summary>
        public override bool hasMorePages()
        {
            return m_Print;
        }

        /// <summary>
        /// The range is always printed in portrait.
        /// </summary>
        public override bool Landscape()
        {
            return false;
        }

        /// <summary>
        /// Uses the engine's default margins on all four sides.
        /// </summary>
        public override void Border(ref float r_borderLeft_mm, ref float r_borderTop_mm, ref float r_borderRight_mm, ref float r_borderBottom_mm)
        {
            PrintEngine.DefaultBorder_mm(ref r_borderLeft_mm, ref r_borderTop_mm, ref r_borderRight_mm, ref r_borderBottom_mm);
        }

        /// <summary>
        /// Returns true for every page it draws, the last one included. m_Print is cleared when
        /// DoPrint finishes, so the call after the last page returns false.
        /// </summary>
        public override bool print()
        {
            if (m_Print)
            {
                if (DoPrint(PrintEngine.doPrintFrame()))
                {
                    m_Print = false;
                }

                return true;
            }
            else
            {
                // nichts mehr zu drucken
                return false;
            }
        }

        /// <summary>
        /// Restores every piece of continuation state to a fresh start. The four top-level sections
        /// combine the caller choice with data availability. The sub-flags are set to true
        /// unconditionally, because their parent section gates them anyway.
        /// </summary>
        public override void reset()
        {
            m_Print = true;

            m_PrintProjektdaten = PrintProjektdatenVorgabe && AllowProjektdatenDrucken();
            m_ProjektdatenLastKey = String.Empty;

            m_PrintGeneratordaten = PrintGeneratordatenVorgabe && AllowGeneratordatenDrucken();
            m_GeneratordatenLastKey = String.Empty;
            m_GeneratorGenerator = 0;

            m_PrintVerschaltung = PrintAuslegungVorgabe && AllowAuslegungDrucken();
            m_VerschaltungLastKey = String.Empty;
            m_Kombination = 0;
            m_Verschaltung = 0;
            m_VerschaltungCounter = 1;

            m_PrintVerschaltungsergebnis = true;
            m_VerschaltungsergebnisLastKey = String.Empty;

            m_PrintTeilgeneratorergebnis = true;
            m_TeilgeneratorergebnisLastKey = String.Empty;

            m_PrintWechselrichterdaten = true;
            m_WechselrichterdatenLastKey = String.Empty;

            m_PrintDiagramme = true;
            m_Diagramm = 0;

            m_PrintErtrag = PrintErtragVorgabe && AllowErtragDrucken();
            m_ErtragLastKey = String.Empty;

            m_PrintGesamtertrag = true;
            m_GesamtertragLastKey = String.Empty;
        }

        /// <summary>
        /// True whenever the site was loaded. A missing country category does not block this
        /// section.
        /// </summary>
        public bool AllowProjektdatenDrucken()
        {
            return m_Standort != null;
        }

        /// <summary>
        /// The generator section needs at least one sub-array, because DoPrintGeneratordaten
        /// indexes m_SortedTeilgeneratoren directly.
        /// </summary>
        public bool AllowGeneratordatenDrucken()
        {
            return m_SortedTeilgeneratoren != null && m_SortedTeilgeneratoren.Count > 0;
        }

        /// <summary>
        /// The wiring section needs at least one combination in the design result.
        /// </summary>
        public bool AllowAuslegungDrucken()
        {
            return m_Kombinationen != null && m_Kombinationen.Count > 0;
        }

        /// <summary>
        /// The yield section needs a yield result from the constructor, because DoPrintErtrag reads
        /// m_Ertrag without a null check.
        /// </summary>
        public bool AllowErtragDrucken()
        {
            return m_Ertrag != null;
        }

        /// <summary>
        /// Runs the sections in the order project, yield, generator, wiring. The first section that
        /// runs out of room ends the page with false, and the later sections wait. Each finished
        /// section, except the last, leaves a 5-unit gap before the next. Returns true only when
        /// every enabled section is done.
        /// </summary>
        public bool DoPrint(RectangleF p_PrintingArea)
        {
            if (m_PrintProjektdaten)
            {
                if (DoPrintProjektdaten(ref p_PrintingArea))
                {
                    // alle Daten erfolgreich gedruckt
                    m_PrintProjektdaten = false;
                }

                if (m_PrintProjektdaten)
                {
                    // Platz aufgebraucht
                    return false;
                }
                else
                {
                    // Zeilenabstand
                    p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                    p_PrintingArea.Y + 5,
                                                    p_PrintingArea.Width,
                                                    p_PrintingArea.Height - 5);
                }
            }

            // The yield section is printed second, ahead of the generator data, even though it is
            // declared later.
            if (m_PrintErtrag)
            {
                if (DoPrintErtrag(ref p_PrintingArea))
                {
                    // alle Daten erfolgreich gedruckt
                    m_PrintErtrag = false;
                }

                if (m_PrintErtrag)
                {
                    // Platz aufgebraucht
                    return false;
                }
                else
                {
                    // Zeilenabstand
                    p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                    p_PrintingArea.Y + 5,
                                                    p_PrintingArea.Width,
                                                    p_PrintingArea.Height - 5);
                }
            }

            if (m_PrintGeneratordaten)
            {
                if (DoPrintGeneratordaten(ref p_PrintingArea))
                {
                    // alle Daten erfolgreich gedruckt
                    m_PrintGeneratordaten = false;
                }

                if (m_PrintGeneratordaten)
                {
                    // Platz aufgebraucht
                    return false;
                }
                else
                {
                    // Zeilenabstand
                    p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                    p_PrintingArea.Y + 5,
                                                    p_PrintingArea.Width,
                                                    p_PrintingArea.Height - 5);
                }
            }

            // No gap follows the wiring section, because nothing is printed after it.
            if (m_PrintVerschaltung)
            {
                if (DoPrintVerschaltung(ref p_PrintingArea))
                {
                    // alle Daten erfolgreich gedruckt
                    m_PrintVerschaltung = false;
                }

                if (m_PrintVerschaltung)
                {
                    // Platz aufgebraucht
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Prints the site table and, where it applies, a two-line notice. It returns false when
        /// the headline plus one blank line, the rest of the table or the notice does not fit.
        /// Table continuation is tracked through m_PrintProjektdaten and m_ProjektdatenLastKey,
        /// which doPrintTable updates by reference; "meldung" as last key holds back the notice.
        /// </summary>
        public bool DoPrintProjektdaten(ref RectangleF p_PrintingArea)
        {
            // h is the next free vertical position. Every block adds its height to it before the
            // area is shrunk at the end.
            float h = p_PrintingArea.Top;
            float lineheight;

            // The headline height is measured without the continued suffix. It serves as the line
            // height for the fit check below.
            SizeF size = PrintEngine.MeasureString(PrintRangeProjektdaten.Projektdaten, PrintEngine.FontHeadlineSub);
            lineheight = size.Height;

            // A non-empty last key means the table or its notice broke on an earlier page, so the
            // headline gets the continued suffix.
            PrintEngine.doPrintText(String.Format("{0}{1}", PrintRangeProjektdaten.Projektdaten, String.IsNullOrEmpty(m_ProjektdatenLastKey) ? String.Empty : PrintResource.Fortgesetzt),
                                    PrintEngine.FontHeadlineSub, PrintEngine.BrushText,
                                    p_PrintingArea, PrintEngine.Alignment.Left);

            // The check runs after the headline has been drawn. It requires room for the headline
            // plus one blank line below it.
            if (h + lineheight * 2 > p_PrintingArea.Bottom)
            {
                // PrintArea ist zuende
                return false;
            }
            else
            {
                h += lineheight * 2;
            }

            // Name lookup falls back in three steps: the current UI culture, then en-GB, then the
            // first stored name. First() throws when the names dictionary is empty. Without a
            // country (m_Kategorie null) the country name stays empty.
            string culture = Thread.CurrentThread.CurrentUICulture.IetfLanguageTag;
            //culture bezogene Namen im Standort
            string cityName = m_Standort.Item1.Names.ContainsKey(culture) ? m_Standort.Item1.Names[culture] : String.Empty;
            string countryName = m_Kategorie != null && m_Kategorie.Names.ContainsKey(culture) ? m_Kategorie.Names[culture] : String.Empty;

            //englische Namen im Standort
            culture = new CultureInfo("en-GB").IetfLanguageTag;
            if (String.IsNullOrEmpty(cityName))
            {
                cityName = m_Standort.Item1.Names.ContainsKey(culture) ? m_Standort.Item1.Names[culture] : m_Standort.Item1.Names.First().Value;
            }
            if (String.IsNullOrEmpty(countryName) && m_Kategorie != null)
            {
                countryName = m_Kategorie.Names.ContainsKey(culture) ? m_Kategorie.Names[culture] : m_Kategorie.Names.First().Value;
            }

            // One row per site field. Coordinates use four decimals, so 9.12345 prints as 9.1235°.
            // Radiation is the sum of every value in Einstrahlungen: twelve values of 100 print as
            // 1200 kWh/m²a.
            var fields = new Dictionary<string, string>
                         {
                             { PrintRangeProjektdaten.Land, countryName },
                             { PrintRangeProjektdaten.Ort, cityName },
                             { PrintRangeProjektdaten.Laengengrad, String.Format("{0}°", m_Standort.Item2.Laengengrad.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat)) },
                             { PrintRangeProjektdaten.Breitengrad, String.Format("{0}°", m_Standort.Item2.Breitengrad.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat)) },
                             { PrintRangeProjektdaten.Einstrahlung, String.Format("{0} kWh/m²a", m_Standort.Item2.Einstrahlungen.Values.Sum().ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat)) },
                             { PrintRangeProjektdaten.HNN, String.Format("{0} {1}", m_Standort.Item2.HNN.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.m) }
                         };

            // "meldung" means the table was finished on an earlier page and only the notice is left.
            if (m_ProjektdatenLastKey == "meldung")
            {
                // Clearing the key lets the check below pass, so the notice is printed. Clearing
                // the flag lets the area update at the end take effect.
                m_ProjektdatenLastKey = String.Empty;
                m_PrintProjektdaten = false;
            }
            else
            {
                // doPrintTable returns the new height and updates the flag and last key by
                // reference. A non-empty key afterwards means it stopped partway through the rows.
                h = PrintEngine.doPrintTable(h, fields,
                                             PrintRangeProjektdaten.Standort, p_PrintingArea.Bottom, ref m_PrintProjektdaten, ref m_ProjektdatenLastKey);
            }

            // The table broke across pages, so the notice is not attempted on this page.
            if (!String.IsNullOrEmpty(m_ProjektdatenLastKey))
            {
                return false;
            }

            // The notice applies only when LadeLand returns "10131" and the generator site has
            // DenmarkKp100LOnly set. The sub-arrays and generator site are reloaded here instead
            // of using the cached fields.
            string language = m_VerwaltungsService.LadeLand();
            Dictionary<int, ITeilgenerator> tg = m_VerwaltungsService.GetTeilgeneratoren();

            IGeneratorStandort gs = m_VerwaltungsService.LadeGeneratorStandort();
            if (String.Equals(language, "10131"))
            {
                if (gs.DenmarkKp100LOnly)
                {
                    // Total DC rating in kW, summing module nominal watts times module count over
                    // all sub-arrays. For example, 10 × 330 W plus 12 × 300 W gives 6900 W, which
                    // is 6.9 kW, so the notice prints.
                    double pvanlagenleistung_kw = (tg.Select(g => g.Value).ToList()).Sum(g => (g.Modul.DcNennleistungW * g.Modulanzahl)) / 1000.0;
                    if (pvanlagenleistung_kw > 6.0)
                    {
                        SizeF sizeText = PrintEngine.MeasureString(PrintRangeProjektdaten.Denmark_KP100L_6kW_MeldungZ1, PrintEngine.FontText);
                        lineheight = sizeText.Height;
                        // Reserves four line heights: two message lines, the gap after them, and
                        // one spare line. If they do not fit, the section stays pending with
                        // "meldung", so the notice follows on the next page without the table.
                        if (h + lineheight * 4 > p_PrintingArea.Bottom)
                        {
                            // PrintArea ist zuende
                            m_PrintProjektdaten = true;
                            m_ProjektdatenLastKey = "meldung";
                            return false;
                        }

                        // Both notice lines use the error brush, and each gets a rectangle exactly
                        // one measured line high.
                        PrintEngine.doPrintText(PrintRangeProjektdaten.Denmark_KP100L_6kW_MeldungZ1,
                                               PrintEngine.FontText, PrintEngine.BrushError, new RectangleF(p_PrintingArea.X, h, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Left);
                        h += lineheight;

                        sizeText = PrintEngine.MeasureString(PrintRangeProjektdaten.Denmark_KP100L_6kW_MeldungZ2, PrintEngine.FontText);
                        lineheight = sizeText.Height;
                        PrintEngine.doPrintText(PrintRangeProjektdaten.Denmark_KP100L_6kW_MeldungZ2,
                                               PrintEngine.FontText, PrintEngine.BrushError, new RectangleF(p_PrintingArea.X, h, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Left);

                        // One line for the second message line plus one line of gap after it.
                        h += lineheight * 2;
                    }
                }
            }

            // The area is shrunk only when the section is completely finished, so later sections
            // start below it on the same page.
            if (!m_PrintProjektdaten)
            {
                // Feld der PrintArea wurde für die Tabelle genutzt
                p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                h,
                                                p_PrintingArea.Width,
                                                p_PrintingArea.Height - (h - p_PrintingArea.Y));
            }
            return true;
        }

        /// <summary>
        /// Prints one headed module table per sub-array, in key order. It resumes at
        /// m_GeneratorGenerator and uses m_GeneratordatenLastKey for tables that were split across
        /// pages. Returns false when a headline or table does not fit, and true after the last
        /// sub-array.
        /// </summary>
        public bool DoPrintGeneratordaten(ref RectangleF p_PrintingArea)
        {
            // Reloaded on each call. Unbalanced load and cos phi come from this copy, while the
            // power ratio limits come from m_GeneratorStandort.
            IGeneratorStandort generatorStandort = m_VerwaltungsService.LadeGeneratorStandort();

            float h = p_PrintingArea.Top;

            // Starts at the sub-array where the previous page stopped. After reset() this is 0.
            for (int i = m_GeneratorGenerator; i < m_SortedTeilgeneratoren.Count; i++)
            {
                // Loads the full sub-array by its key. The sorted dictionary only supplies the
                // order.
                ITeilgenerator teilgenerator = m_VerwaltungsService.LadeTeilgenerator(m_SortedTeilgeneratoren.ElementAt(i).Key);

                IAntwortObjekt<IPvModulM> pvModul = m_GeneratorService.GetPvModul(teilgenerator.PvModulSolSArtNr);
                IAntwortObjekt<IHerstellerM> hersteller = m_GeneratorService.GetHersteller(teilgenerator.PvModulHersteller);

                // When a lookup fails or finds nothing this sub-array is left out, so the section
                // still comes to an end.
                if (m_GeneratorStandort == null ||
                    !pvModul.Erfolgreich || pvModul.Daten == null ||
                    !hersteller.Erfolgreich || hersteller.Daten == null)
                {
                    continue;
                }

                // Überschrift für die Tabelle
                String title = String.Format("{0} {1}: {2}", PrintRangeGenerator.PVGenerator,
                                                             m_SortedTeilgeneratoren.ElementAt(i).Key,
                                                             PrintRangeGenerator.Teilgenerator);
                // A non-empty last key means this sub-array's table was split, so its headline
                // gets the continued suffix.
                if (!String.IsNullOrEmpty(m_GeneratordatenLastKey))
                {
                    title = String.Format("{0}{1}", title, PrintResource.Fortgesetzt);
                }
                SizeF size = PrintEngine.MeasureString(title, PrintEngine.FontHeadlineSub);
                float lineheight = size.Height;

                // Stores i so the next page starts again at this sub-array, headline included.
                if (h + lineheight * 2 > p_PrintingArea.Bottom)
                {
                    // PrintArea ist zuende
                    m_GeneratorGenerator = i;
                    m_PrintGeneratordaten = true;
                    return false;
                }

                Data ucs = m_ErgebnisOberflaecheService.GetOptimaleKombination();

                // Passes the 1-based position i + 1 in key order, not the dictionary key, to count
                // the modules wired for this sub-array.
                int modulanzahl = ucs.getAnzahlPVModuleAnInternerVerschaltung(i + 1);

                PrintEngine.doPrintText(title, PrintEngine.FontHeadlineSub, PrintEngine.BrushText,
                                       new RectangleF(p_PrintingArea.X, h, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Left);
                h += lineheight * 2;

                // Rated power is module watts times count over 1000. For example, 300 W × 20
                // modules prints as 6.00 kWp. Cell type and technology are looked up as resource
                // names, so a value with no resource entry yields null.
                var fields = new Dictionary<string, string>
                             {
                                 { PrintRangeGenerator.Modulhersteller, hersteller.Daten.Name },
                                 { PrintRangeGenerator.Modultyp, pvModul.Daten.Name },
                                 { PrintRangeGenerator.Modulanzahl, modulanzahl.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat) },
                                 { PrintRangeGenerator.Nennleistung, String.Format("{0} {1}", (pvModul.Daten.DcNennleistungW * modulanzahl / 1000.0).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KWP) },
                                 { PrintRangeGenerator.LeistungsverhaeltnisMin, String.Format("{0} {1}", m_GeneratorStandort.LeistungsverhaeltnisMin.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                 { PrintRangeGenerator.LeistungsverhaeltnisMax, String.Format("{0} {1}", m_GeneratorStandort.LeistungsverhaeltnisMax.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                 { PrintRangeGenerator.Schieflast, String.Format("{0} {1}", generatorStandort.PhasenschieflastGlobal.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KVA) },
                                 { PrintRangeGenerator.CosPhi, generatorStandort.CosPhi.ToString(CultureInfo.CurrentUICulture) },
                                 { PrintRangeGenerator.Neigung, String.Format("{0}°", teilgenerator.Neigung.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat)) },
                                 { PrintRangeGenerator.Ausrichtung, String.Format("{0}°", teilgenerator.Ausrichtung.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat)) },
                                 { PrintRangeGenerator.DCNennleistung, String.Format("{0} {1}", pvModul.Daten.DcNennleistungW.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.W) },
                                 { PrintRangeGenerator.Wirkungsgrad, String.Format("{0} {1}", (pvModul.Daten.Wirkungsgrad * 100.0).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                 { PrintRangeGenerator.TkLeerlaufspannung, String.Format("{0} {1}", pvModul.Daten.TkLeerlaufspannungMvProK.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.MvProK) },
                                 { PrintRangeGenerator.TkKurzschlussstrom, String.Format("{0} {1}", pvModul.Daten.TkKurzschlussstromMaProK.ToString("F4", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.MaProK) },
                                 { PrintRangeGenerator.MPPSpannungSTC, String.Format("{0} {1}", pvModul.Daten.MppSpannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                 { PrintRangeGenerator.MPPStromSTC, String.Format("{0} {1}", pvModul.Daten.MppStromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.A) },
                                 { PrintRangeGenerator.KurzschlussstromSTC, String.Format("{0} {1}", pvModul.Daten.KurzschlussstromStcA.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.A) },
                                 { PrintRangeGenerator.LeerlaufspannungSTC, String.Format("{0} {1}", pvModul.Daten.LeerlaufspannungStcV.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                 { PrintRangeGenerator.Systemspannung, String.Format("{0} {1}", pvModul.Daten.MaxSystemspannungV.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                 { PrintRangeGenerator.Zelltechnologie, PrintRangeGenerator.ResourceManager.GetString(pvModul.Daten.Zelltyp) },
                                 { PrintRangeGenerator.Zellmaterial, PrintRangeGenerator.ResourceManager.GetString(pvModul.Daten.Modultechnologie) },
                                 { PrintRangeGenerator.ModulAbmessungen, pvModul.Daten.Breite + "/" + pvModul.Daten.Hoehe + "/" + pvModul.Daten.Tiefe }
                             };

                // doPrintTable resumes from m_GeneratordatenLastKey and sets it back to empty when
                // the table completes.
                h = PrintEngine.doPrintTable(h, fields,
                                             PrintRangeGenerator.Moduldaten, p_PrintingArea.Bottom, ref m_PrintGeneratordaten, ref m_GeneratordatenLastKey);

                if (!String.IsNullOrEmpty(m_GeneratordatenLastKey))
                {
                    m_GeneratorGenerator = i;
                    return false;
                }

                // The 5-unit gap is added only between sub-arrays. DoPrint adds its own gap after
                // the last one.
                if (i != m_SortedTeilgeneratoren.Count - 1)
                {
                    // Zeilenabstand
                    h += 5;
                }
            }

            if (!m_PrintGeneratordaten)
            {
                // Feld der PrintArea wurde für die Tabelle genutzt
                p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                h,
                                                p_PrintingArea.Width,
                                                p_PrintingArea.Height - (h - p_PrintingArea.Y));
            }
            return true;
        }

        /// <summary>
        /// Prints every wiring with a non-zero copy count as a headline, a result table, an MPPT
        /// table, an inverter table and one diagram pair per MPPT. m_Verschaltung, the sub-table
        /// flags, the last keys and m_Diagramm record how far the current wiring got, so a page
        /// break at any of these steps resumes there.
        /// </summary>
        public bool DoPrintVerschaltung(ref RectangleF p_PrintingArea)
        {
            float h = p_PrintingArea.Top;

            // The optimal combination is fetched again on every page. m_listVerschaltungenWieOft
            // is read with the same index i as the wiring list.
            Data kombination = m_ErgebnisOberflaecheService.GetOptimaleKombination();
            IAntwortObjekt<IErtrag> ertrag = m_ErgebnisOberflaecheService.GetErtag();
            var verschaltungsList = kombination.getVerschaltungen(true);

            for (int i = m_Verschaltung; i < verschaltungsList.Count; i++)
            {
                // Wirings used zero times are skipped without printing anything or advancing the
                // counter.
                if (kombination.m_listVerschaltungenWieOft[i] == 0)
                {
                    continue;
                }

                // Flattens the wiring into per-MPPT voltages, currents and inverter data for the
                // tables below.
                PrintVerschaltung pv = PrintVerschaltung.Convert(verschaltungsList[i], m_VerwaltungsService);

                // The yield is fetched or calculated again for each wiring. When the answer fails,
                // the specific yield and performance ratio stay 0.
                IAntwortObjekt<IErtrag> ertragVerschaltung = m_ErgebnisOberflaecheService.HasErtrag() ? m_ErgebnisOberflaecheService.GetErtag() : m_ErgebnisOberflaecheService.CalcErtrag();
                if (ertragVerschaltung.Erfolgreich)
                {
                    // Each copy of a wiring has its yield, carrying the wiring's index in this list.
                    pv.SpezifischerErtrag = ertragVerschaltung.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == i).Ertrag;
                    pv.PerformanceRatioProzent = ertragVerschaltung.Daten.VerschaltungsErtraege.First(p_Ve => p_Ve.Index == i).PerformanceRatio;
                }

                // For example, the third printed wiring used twice yields "<label> 3 = 2 x <maker>
                // <type>".
                string title = String.Format("{0} {1} = {2} x {3}", PrintRangeVerschaltung.AuslegungVerschaltung,
                                                                    m_VerschaltungCounter,
                                                                    kombination.m_listVerschaltungenWieOft[i],
                                                                    pv.WechselrichterName);
                // Any continuation marker means this wiring was already started on an earlier
                // page, so the headline gets the suffix. Otherwise a new wiring begins, and its
                // sub-tables are re-armed.
                if (!String.IsNullOrEmpty(m_VerschaltungsergebnisLastKey) ||
                    !String.IsNullOrEmpty(m_TeilgeneratorergebnisLastKey) ||
                    !String.IsNullOrEmpty(m_WechselrichterdatenLastKey)
                    || !String.IsNullOrEmpty(m_VerschaltungLastKey)
                    || m_Diagramm > 0)
                {
                    title = String.Format("{0}{1}", title, PrintResource.Fortgesetzt);
                }
                else
                {
                    m_PrintVerschaltungsergebnis = true;
                    m_PrintTeilgeneratorergebnis = true;
                    m_PrintWechselrichterdaten = true;
                    m_VerschaltungLastKey = String.Empty;
                    m_PrintDiagramme = true;
                }

                SizeF size = PrintEngine.MeasureString(title, PrintEngine.FontHeadlineSub);
                float lineheight = size.Height;

                // Reserves the headline, a blank line and one more line. "header" makes the
                // headline on the next page carry the suffix and keeps the sub-flags from being
                // re-armed.
                if (h + lineheight * 3 > p_PrintingArea.Bottom)
                {
                    // PrintArea ist zuende
                    m_Verschaltung = i;
                    m_VerschaltungLastKey = "header";
                    return false;
                }

                PrintEngine.doPrintText(title, PrintEngine.FontHeadlineSub, PrintEngine.BrushText,
                                       new RectangleF(p_PrintingArea.X, h, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Left);
                h += lineheight * 2;

                #region PrintEngine.doPrintTable1 - Spalten 2-5
                // The performance ratio is stored as a fraction: 0.834 prints as 83 %. Voltages
                // and currents come from PrintVerschaltung.Convert.
                if (m_PrintVerschaltungsergebnis)
                {
                    var fieldsVerschaltungsergebnis = new Dictionary<string, string>()
                                                      {
                                                          { PrintRangeVerschaltung.MPPSpannungMax, String.Format("{0} {1}", pv.MppSpannungMax.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                          { PrintRangeVerschaltung.PVSPannungMax, String.Format("{0} {1}", pv.DcSpannungMax.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                          { PrintRangeVerschaltung.SystemspannungMax, String.Format("{0} {1}", pv.SystemSpannungMax.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                          { PrintRangeVerschaltung.PVStromMax, String.Format("{0} {1}", pv.DcStromMax.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.A) },
                                                          { PrintRangeVerschaltung.Leistungsverhaeltnis, String.Format("{0} {1}", pv.Leistungsverhaeltnis.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                                          { PrintRangeVerschaltung.PerformanceRation, String.Format("{0} {1}", (pv.PerformanceRatioProzent * 100).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                                          { PrintRangeVerschaltung.SpezifischerErtrag, String.Format("{0} {1}", (pv.SpezifischerErtrag).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KWH) }
                                                      };

                    // The table heading repeats the copy count and inverter name of this wiring.
                    h = PrintEngine.doPrintTable(h, fieldsVerschaltungsergebnis,
                                                 String.Format("{0}: {1} x {2}", PrintRangeVerschaltung.TeilgeneratorErgebnis, kombination.m_listVerschaltungenWieOft[i], pv.WechselrichterName), p_PrintingArea.Bottom, ref m_PrintVerschaltungsergebnis, ref m_VerschaltungsergebnisLastKey);

                    if (!String.IsNullOrEmpty(m_VerschaltungsergebnisLastKey))
                    {
                        m_Verschaltung = i;
                        return false;
                    }
                    // Zeilenabstand
                    h += 5;
                }
                #endregion

                {
                    #region PrintEngine.doPrintTable2 - Spalten 6-7
                    // One column per MPPT, with row labels as keys. The temperature labels are
                    // formatted with the site module temperatures, so the lookups below must build
                    // the same formatted strings to hit the same keys.
                    if (m_PrintTeilgeneratorergebnis)
                    {
                        var header = new List<string> { PrintRangeVerschaltung.Verschaltungsergebnis };
                        var fieldsTeilgeneratorergebnis = new Dictionary<string, List<string>>
                                                          {
                                                              { PrintRangeVerschaltung.Strings, new List<string>() },
                                                              { String.Format(PrintRangeVerschaltung.StrangMPPSpannung70C, m_GeneratorStandort.ModultemperaturMax), new List<string>() },
                                                              { PrintRangeVerschaltung.StrangMPPSpannung25C, new List<string>() },
                                                              { String.Format(PrintRangeVerschaltung.StrangMPPSpannungMinus10C, m_GeneratorStandort.ModultemperaturMin), new List<string>() },
                                                              { PrintRangeVerschaltung.DCStromMax, new List<string>() },
                                                              { PrintRangeVerschaltung.Modulfeld, new List<string>() }
                                                          };

                        // Fills the columns in MPPT order. Each row list gets exactly one entry
                        // per MPPT, matching the header list.
                        for (int j = 0; j < pv.MpptListe.Count; j++)
                        {
                            PrintMppt p_M = pv.MpptListe[j];
                            header.Add(String.Format("{0} {1}", PrintRangeVerschaltung.MPPT, j + 1));

                            // Prints strings times modules per string. For example, 2 strings of
                            // 12 modules print as "2 x 12".
                            fieldsTeilgeneratorergebnis[PrintRangeVerschaltung.Strings].Add(String.Format("{0} x {1}", p_M.AnzahlStraenge.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat), p_M.AnzahlModuleProStrang.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat)));
                            fieldsTeilgeneratorergebnis[String.Format(PrintRangeVerschaltung.StrangMPPSpannung70C, m_GeneratorStandort.ModultemperaturMax)].Add(String.Format("{0} {1}", p_M.StrangSpannung70.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V));
                            fieldsTeilgeneratorergebnis[PrintRangeVerschaltung.StrangMPPSpannung25C].Add(String.Format("{0} {1}", p_M.StrangSpannung25.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V));
                            fieldsTeilgeneratorergebnis[String.Format(PrintRangeVerschaltung.StrangMPPSpannungMinus10C, m_GeneratorStandort.ModultemperaturMin)].Add(String.Format("{0} {1}", p_M.StrangSpannungM10.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V));
                            fieldsTeilgeneratorergebnis[PrintRangeVerschaltung.DCStromMax].Add(String.Format("{0} {1}", p_M.MaxGeneratorStrom.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.A));
                            fieldsTeilgeneratorergebnis[PrintRangeVerschaltung.Modulfeld].Add(String.Format("{0}", p_M.Modulfeld));
                        }

                        // The fit check uses the wiring headline's line height. When it fails,
                        // "header" makes the next page reprint the headline with the suffix before
                        // this table.
                        if (h + lineheight * 3 > p_PrintingArea.Bottom)
                        {
                            // PrintArea ist zuende
                            m_Verschaltung = i;
                            m_VerschaltungLastKey = "header";
                            return false;
                        }

                        // This overload takes a header row plus one list of values per row label.
                        h = PrintEngine.doPrintTable(h, fieldsTeilgeneratorergebnis, header,
                                                     p_PrintingArea.Bottom, ref m_PrintTeilgeneratorergebnis, ref m_TeilgeneratorergebnisLastKey);
                        if (!String.IsNullOrEmpty(m_TeilgeneratorergebnisLastKey))
                        {
                            m_Verschaltung = i;
                            return false;
                        }
                        // Zeilenabstand
                        h += 5;
                    }
                    #endregion

                    {
                        #region PrintEngine.doPrintTable3 - Spalte 8-9
                        // Inverter data sheet values from the catalogue entry matched in Convert.
                        // A nominal power of 5000 VA prints as 5 kVA.
                        if (m_PrintWechselrichterdaten)
                        {
                            var fieldsWechselrichterdaten = new Dictionary<string, string>
                                                            {
                                                                { PrintRangeVerschaltung.Name, pv.WechselrichterName },
                                                                { PrintRangeVerschaltung.AnzahlMPPT, pv.Wechselrichter.AnzahlMppTracker.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat) },
                                                                { PrintRangeVerschaltung.MPPSpannungMin, String.Format("{0} {1}", pv.Wechselrichter.UmppMin_V.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                                { PrintRangeVerschaltung.MPPSpannungMax, String.Format("{0} {1}", pv.Wechselrichter.UmppMax_V.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                                { PrintRangeVerschaltung.Leerlaufspannung, String.Format("{0} {1}", pv.Wechselrichter.UdcMax_V.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                                { PrintRangeVerschaltung.DCStromMax, String.Format("{0} {1}", pv.Wechselrichter.IdcNenn_A.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.A) },
                                                                { PrintRangeVerschaltung.Nennleistung, String.Format("{0} {1}", (pv.Wechselrichter.PacNenn_VA / 1000).ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KVA) },
                                                                { PrintRangeVerschaltung.WechselrichterDatenblatt_Nennspannung, String.Format("{0} {1}", pv.Wechselrichter.UacNenn_V.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.V) },
                                                                { PrintRangeVerschaltung.Einspeisephasen, pv.Wechselrichter.AnzahlEinspeisePhasen.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat) },
                                                                { PrintRangeVerschaltung.WirkungsgradMax, String.Format("{0} {1}", (pv.Wechselrichter.EtaMax_Absolute * 100).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                                                { PrintRangeVerschaltung.WechselrichterDatenblatt_WirkungsgradEuro, String.Format("{0} {1}", (pv.Wechselrichter.EtaEuro_Absolute * 100).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) },
                                                                { PrintRangeVerschaltung.Schutzart, pv.Wechselrichter.SchutzartIP.ToString(Thread.CurrentThread.CurrentUICulture.NumberFormat) },
                                                                { PrintRangeVerschaltung.DCFreischalter, pv.Wechselrichter.DCFreischalter ? PrintResource.Ja : PrintResource.Nein }
                                                            };

                            // The first row key is stored as the last key, so the headline gets
                            // the continued suffix on the next page and doPrintTable receives that
                            // key.
                            if (h + lineheight * 3 > p_PrintingArea.Bottom)
                            {
                                // PrintArea ist zuende
                                m_WechselrichterdatenLastKey = fieldsWechselrichterdaten.Keys.First();
                                m_Verschaltung = i;
                                return false;
                            }

                            h = PrintEngine.doPrintTable(h, fieldsWechselrichterdaten,
                                                         PrintRangeVerschaltung.WechselrichterDaten, p_PrintingArea.Bottom, ref m_PrintWechselrichterdaten, ref m_WechselrichterdatenLastKey);
                            if (!String.IsNullOrEmpty(m_WechselrichterdatenLastKey))
                            {
                                m_Verschaltung = i;
                                return false;
                            }
                        }
                        #endregion

                        {
                            #region DoPrintDiagramme - Spalte 10-11
                            // Each MPPT gets a pair of diagrams side by side, with the array
                            // current on the left and the DC voltage on the right, each requested
                            // at 310 × 250.
                            if (m_PrintDiagramme)
                            {
                                for (int j = m_Diagramm; j < pv.MpptListe.Count; j++)
                                {
                                    PrintMppt mppt = pv.MpptListe[j];

                                    IAntwortObjekt<Image> p_Image_array = m_ErgebnisOberflaecheService.GetDiagramm
                                        (DiagrammArt.Iarray, mppt.Wechselrichter, mppt.Modul, j, mppt.AnzahlStraenge,
                                        mppt.AnzahlModuleProStrang, 310, 250);

                                    IAntwortObjekt<Image> p_Image_udc = m_ErgebnisOberflaecheService.GetDiagramm
                                        (DiagrammArt.Udc, mppt.Wechselrichter, mppt.Modul, j, mppt.AnzahlStraenge,
                                        mppt.AnzahlModuleProStrang, 310, 250);

                                    // When a diagram cannot be made this MPPT's row is left out,
                                    // so h stays and the section still comes to an end.
                                    if (!p_Image_array.Erfolgreich || p_Image_array.Daten == null ||
                                        !p_Image_udc.Erfolgreich || p_Image_udc.Daten == null)
                                    {
                                        continue;
                                    }

                                    // Only the left diagram is checked against the page. The right
                                    // one shares its row, so its result is not checked.
                                    if (!PrintDiagramm(p_Image_array.Daten, p_PrintingArea, ref h, 0, j + 1))
                                    {
                                        m_Verschaltung = i;
                                        m_Diagramm = j;
                                        m_VerschaltungLastKey = "diagramme";
                                        return false;
                                    }
                                    PrintDiagramm(p_Image_udc.Daten, p_PrintingArea, ref h, 1, j + 1);
                                }
                            }
                            // Zeilenabstand
                            h += 5;
                            m_VerschaltungLastKey = String.Empty;
                            m_VerschaltungCounter++;
                            m_Diagramm = 0;
                            m_PrintDiagramme = false;
                            #endregion
                        }
                    }
                }
            }

            // All sub-flags are false only after at least one wiring has finished. The trailing
            // 5-unit gap is removed before the area is shrunk. If every wiring had zero copies,
            // the flags stay true from reset() and the area is left as it was.
            if (!m_PrintVerschaltungsergebnis &&
                !m_PrintTeilgeneratorergebnis &&
                !m_PrintWechselrichterdaten &&
                !m_PrintDiagramme)
            {
                // Gemeinsammer Zeilenabstand
                h -= 5;
                // Feld der PrintArea wurde für die Diagramme genutzt
                p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                h,
                                                p_PrintingArea.Width,
                                                p_PrintingArea.Height - (h - p_PrintingArea.Y));
            }
            return true;
        }

        /// <summary>
        /// Draws one diagram at its native physical size. Offset 0 draws the MPPT title and the
        /// left image, and offset 1 draws the right image and then advances the height past the
        /// row. Returns false without drawing when the title and image do not fit.
        /// </summary>
        private bool PrintDiagramm(Image p_Image, RectangleF p_PrintingArea, ref float p_NextHeight, int p_Offset, int p_Mppt)
        {
            // Converts pixels to millimetres through the image DPI. For example, 310 px at 96 dpi
            // is 310 / (96 / 25.4) ≈ 82.0 mm.
            float pImageWidth = p_Image.Width / (p_Image.HorizontalResolution / 25.4f);
            float pImageHeight = p_Image.Height / (p_Image.VerticalResolution / 25.4f);

            // Überschrift für die Tabelle
            string title = String.Format("{0} {1}", PrintRangeVerschaltung.MPPT, p_Mppt);
            SizeF size = PrintEngine.MeasureString(title, PrintEngine.FontText);
            float lineheight = size.Height;

            // The left image also needs room for its title line. The right image needs room only
            // for itself, because the title is already printed.
            if (p_NextHeight + pImageHeight + (p_Offset == 0 ? lineheight : 0) > p_PrintingArea.Bottom)
            {
                // PrintArea ist zuende
                return false;
            }

            if (p_Offset == 0)
            {
                PrintEngine.doPrintText(title, PrintEngine.FontText, PrintEngine.BrushText,
                                       new RectangleF(p_PrintingArea.X, p_NextHeight, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Center);
                p_NextHeight += lineheight;
            }

            // The right image is placed one image width plus 2 to the right of the left image, on
            // the same top edge.
            var printRect = new RectangleF(p_PrintingArea.X + (pImageWidth + 2) * p_Offset, p_NextHeight, pImageWidth, pImageHeight);
            PrintEngine.doPrintImage(p_Image, printRect);

            // Only the right image advances the height, so both images of a pair share one row.
            if (p_Offset == 1)
            {
                p_NextHeight += pImageHeight;
            }

            return true;
        }

        /// <summary>
        /// Prints the yield headline and its table. The headline suffix appears only when the
        /// headline itself did not fit earlier, because m_ErtragLastKey is cleared once the
        /// headline is drawn.
        /// </summary>
        public bool DoPrintErtrag(ref RectangleF p_PrintingArea)
        {
            float h = p_PrintingArea.Top;

            // Gesamtertrag
            if (m_PrintGesamtertrag)
            {
                string gesamtertrag = PrintRangeErtrag.ErtragGesamt;
                if (!String.IsNullOrEmpty(m_ErtragLastKey))
                {
                    gesamtertrag = String.Format("{0}{1}", gesamtertrag, PrintResource.Fortgesetzt);
                }
                SizeF size = PrintEngine.MeasureString(gesamtertrag, PrintEngine.FontHeadlineSub);
                float lineheight = size.Height;

                // Requires room for the headline plus one blank line.
                if (h + lineheight * 2 > p_PrintingArea.Bottom)
                {
                    // PrintArea ist zuende
                    m_ErtragLastKey = "header";
                    return false;
                }

                PrintEngine.doPrintText(gesamtertrag, PrintEngine.FontHeadlineSub, PrintEngine.BrushText,
                                       new RectangleF(p_PrintingArea.X, h, p_PrintingArea.Width, lineheight), PrintEngine.Alignment.Left);
                m_ErtragLastKey = String.Empty;
                h += lineheight * 2;

                Data kombination = m_ErgebnisOberflaecheService.GetOptimaleKombination();
                // The PV power is in watts. The specific yield is the total divided by the power
                // times 1000. For example, 9500 kWh / 10000 W × 1000 = 950.00 kWh/kWp.
                double pvleistung = kombination.getGesamtPVLeistung_W(false);

                var fields = new Dictionary<string, string>
                             {
                                 { PrintRangeErtrag.ErtragGesamt, String.Format("{0} {1}", m_Ertrag.Gesamtertrag.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KWH) },
                                 { PrintRangeErtrag.ErtragSpezGesamt, String.Format("{0} {1}", (m_Ertrag.Gesamtertrag / pvleistung * 1000).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.KWHproKWP) },
                                 { PrintRangeErtrag.CO2EmissionVermieden, String.Format("{0} {1}", m_Ertrag.CO2Vermieden.ToString("F0", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.t) },
                                 { PrintRangeErtrag.PerformanceRatio, String.Format("{0} {1}", (m_Ertrag.PerformanceRatio * 100).ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Prozent) }
                             };

                // The revenue row is added only when the site's category id equals "10004".
                if (m_Standort != null && m_Standort.Item1.KategorieId.Equals("10004"))
                {
                    fields.Add(PrintRangeErtrag.UmsatzGesamt, String.Format("{0} {1}", m_Ertrag.Gesamtumsatz.ToString("F2", Thread.CurrentThread.CurrentUICulture.NumberFormat), PrintResource.Euro));
                }

                // The table continues from m_GesamtertragLastKey. m_PrintGesamtertrag turns false
                // when it completes.
                h = PrintEngine.doPrintTable(h, fields,
                                             PrintRangeErtrag.Gesamtergebnis, p_PrintingArea.Bottom, ref m_PrintGesamtertrag, ref m_GesamtertragLastKey);
                if (!String.IsNullOrEmpty(m_GesamtertragLastKey))
                {
                    // PrintArea ist zuende
                    return false;
                }

                // The area is shrunk only after the table is finished, so later sections start
                // below it.
                if (!m_PrintGesamtertrag)
                {
                    // Feld der PrintArea wurde für die Tabelle genutzt
                    p_PrintingArea = new RectangleF(p_PrintingArea.X,
                                                    h,
                                                    p_PrintingArea.Width,
                                                    p_PrintingArea.Height - (h - p_PrintingArea.Y));
                }
            }

            return true;
        }

        /// <summary>
        /// Print-ready view of one wiring. Convert computes its per-MPPT values and maxima from the
        /// design objects and the generator site temperatures. The performance ratio and specific
        /// yield are filled in afterwards by the wiring loop.
        /// </summary>
        private class PrintVerschaltung
        {
            public string WechselrichterName { get; private set; }
            public List<PrintMppt> MpptListe { get; private set; }
            public double MppSpannungMax { get; private set; }
            public double DcSpannungMax { get; private set; }
            public double SystemSpannungMax { get; private set; }
            public double DcStromMax { get; private set; }
            public double Leistungsverhaeltnis { get; private set; }
            public double PerformanceRatioProzent { get; set; }
            public double SpezifischerErtrag { get; set; }

            public IWechselrichter Wechselrichter { get; private set; }

            private PrintVerschaltung() { }

            /// <summary>
            /// Walks the inverter's MPP trackers in order and builds one PrintMppt per tracker. The
            /// maxima start at Double.MinValue and the system voltage limit at Double.MaxValue, so
            /// the first tracker always replaces them.
            /// </summary>
            public static PrintVerschaltung Convert(Galnelio.Auslegung.Verschaltung p_Verschaltung, IVerwaltungsService p_VerwaltungsService)
            {
                var pv = new PrintVerschaltung();
                IGeneratorStandort gs = p_VerwaltungsService.LadeGeneratorStandort();

                pv.WechselrichterName = String.Format("{0} {1}", p_Verschaltung.Wechselrichter.Hersteller, p_Verschaltung.Wechselrichter.Typ);
                pv.MppSpannungMax = Double.MinValue;
                pv.DcSpannungMax = Double.MinValue;
                pv.DcStromMax = Double.MinValue;

                pv.MpptListe = new List<PrintMppt>();

                // Matches the catalogue inverter by article number. The result is null when there
                // is no match, and SingleOrDefault throws when there are several.
                pv.Wechselrichter = p_VerwaltungsService.GetAuslegungsWechselrichter().SingleOrDefault(wr => wr.Artikelnummer.Equals(p_Verschaltung.Wechselrichter.Artikelnummer));

                var systemSpannungMax = Double.MaxValue;

                for (int i = 0; i < p_Verschaltung.Wechselrichter.ListMPPTracker.Count; i++)
                {
                    IPVModul pvModul = p_Verschaltung.getPVModulAnMPPT(i);

                    var pmppt = new PrintMppt
                                {
                                    AnzahlModuleProStrang = (int)p_Verschaltung.getModuleProStringAmMPPT(i),
                                    AnzahlStraenge = p_Verschaltung.getStringsAmMPPT(i)
                                };

                    // String voltage is the per-module voltage times modules per string. For
                    // example, 34.5 V × 12 = 414 V. The 25 °C value and the site maximum
                    // temperature value use MPP voltage.
                    pmppt.StrangSpannung25 = (double)pvModul.getUmpp_V(25, 1000, false) *
                                             pmppt.AnzahlModuleProStrang;
                    pmppt.StrangSpannung70 = (double)pvModul.getUmpp_V((decimal)gs.ModultemperaturMax, 1000, false) *
                                             pmppt.AnzahlModuleProStrang;
                    // The value at the site minimum temperature uses open-circuit voltage. For
                    // example, 45 V × 12 modules = 540 V, and this feeds DcSpannungMax.
                    pmppt.StrangSpannungM10 = (double)pvModul.getUoc_V((decimal)gs.ModultemperaturMin, 1000, false) *
                                              pmppt.AnzahlModuleProStrang;

                    // The current is set only when the tracker has at least one string with
                    // modules. Otherwise it stays 0. For example, 9.5 A × 2 strings = 19 A.
                    if (p_Verschaltung.getStringsAmMPPT(i) * pmppt.AnzahlModuleProStrang > 0)
                    {
                        pmppt.MaxGeneratorStrom = (double)pvModul.Impp_A * pmppt.AnzahlStraenge;
                    }


                    if (pmppt.StrangSpannungM10 > pv.DcSpannungMax)
                    {
                        pv.DcSpannungMax = pmppt.StrangSpannungM10;
                    }

                    pmppt.Modul = p_Verschaltung.getPVModulAnMPPT(i);

                    pmppt.Wechselrichter = p_Verschaltung.Wechselrichter;

                    // The system voltage limit is the lowest module system voltage across
                    // trackers. It is capped below by the inverter's maximum DC voltage.
                    systemSpannungMax = Math.Min(systemSpannungMax, (double)pvModul.UmaxSystem_V);

                    pmppt.Modulfeld = p_Verschaltung.getDachVonMPPT(i);

                    pv.MpptListe.Add(pmppt);
                }

                // Max() throws when the inverter has no MPP trackers, because the list is then
                // empty.
                // The highest MPP voltage of a string is reached at the minimum module temperature.
                pv.MppSpannungMax = pv.MpptListe.Select(p_M => (double)p_M.Modul.getUmpp_V((decimal)gs.ModultemperaturMin, 1000, false) * p_M.AnzahlModuleProStrang).Max();
                pv.DcStromMax = pv.MpptListe.Select(p_M => p_M.MaxGeneratorStrom).Max();
                pv.SystemSpannungMax = Math.Min(systemSpannungMax, (double)p_Verschaltung.Wechselrichter.UdcMax_V);
                // The power ratio comes from the design object, using the generator site's cos
                // phi.
                pv.Leistungsverhaeltnis = p_Verschaltung.getLeistungsverhaeltnis_prozent(true, true, gs.CosPhi);

                return pv;
            }
        }

        /// <summary>
        /// Per-tracker values for the MPPT table and the diagrams. StrangSpannung70 and
        /// StrangSpannungM10 are computed at the site's maximum and minimum module temperature.
        /// </summary>
        private class PrintMppt
        {
            public int AnzahlStraenge { get; set; }
            public int AnzahlModuleProStrang { get; set; }
            public double StrangSpannung70 { get; set; }
            public double StrangSpannung25 { get; set; }
            public double StrangSpannungM10 { get; set; }
            public double MaxGeneratorStrom { get; set; }
            public IWechselrichter Wechselrichter { get; set; }
            public IPVModul Modul { get; set; }
            public int Modulfeld { get; set; }
        }
    }
}
