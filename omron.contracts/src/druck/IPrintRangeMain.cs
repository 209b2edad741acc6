/*
 * Extends IPrintRange with a default flag, an Allow check and a print method for each section.
 */
using System;
using System.Drawing;

namespace omron.contracts.druck
{
    public interface IPrintRangeMain : IPrintRange
    {
        Boolean PrintProjektdatenVorgabe { get; set; }
        Boolean PrintGeneratordatenVorgabe { get; set; }
        Boolean PrintAuslegungVorgabe { get; set; }
        Boolean PrintErtragVorgabe { get; set; }

        Boolean AllowProjektdatenDrucken();
        Boolean AllowGeneratordatenDrucken();
        Boolean AllowAuslegungDrucken();
        Boolean AllowErtragDrucken();

        /// <summary>
        /// DoPrint takes the area by value, but the section methods take it by ref. A change a
        /// section method makes to the rectangle is therefore seen by the caller and can feed the
        /// next call.
        /// </summary>
        Boolean DoPrint(RectangleF p_PrintingArea);
        Boolean DoPrintProjektdaten(ref RectangleF p_PrintingArea);
        Boolean DoPrintGeneratordaten(ref RectangleF p_PrintingArea);
        Boolean DoPrintVerschaltung(ref RectangleF p_PrintingArea);
        Boolean DoPrintErtrag(ref RectangleF p_PrintingArea);
    }
}
