using System;
using System.Drawing;

namespace omron.contracts.druck
{
    /// <summary>
    /// Main print range whose Vorgabe flags choose sections, with Allow* checks for each.
    /// </summary>
    public interface IPrintRangeMain : IPrintRange
    {
        Boolean PrintProjektdatenVorgabe { get; set; }
        Boolean PrintGeneratordatenVorgabe { get; set; }
        Boolean PrintAuslegungVorgabe { get; set; }
        Boolean PrintErtragVorgabe { get; set; }

        /// <summary>
        /// true while content remains for further pages.
        /// </summary>
        bool hasMorePages();
        Boolean Landscape();
        /// <summary>
        /// Margins in millimetres, passed by ref so the range can change them.
        /// </summary>
        void Border(ref float r_borderLeft_mm, ref float r_borderTop_mm, ref float r_borderRight_mm, ref float r_borderBottom_mm);
        bool print();
        /// <summary>
        /// Resets paging state so printing can start over.
        /// </summary>
        void reset();

        /// <summary>
        /// Allow* reports whether the data for that section exists to print.
        /// </summary>
        Boolean AllowProjektdatenDrucken();
        Boolean AllowGeneratordatenDrucken();
        Boolean AllowAuslegungDrucken();
        Boolean AllowErtragDrucken();

        /// <summary>
        /// Prints the chosen sections into the given area.
        /// </summary>
        Boolean DoPrint(RectangleF p_PrintingArea);
        /// <summary>
        /// Section printers take the area by ref so each one can shrink it for the next.
        /// </summary>
        Boolean DoPrintProjektdaten(ref RectangleF p_PrintingArea);
        Boolean DoPrintGeneratordaten(ref RectangleF p_PrintingArea);
        Boolean DoPrintVerschaltung(ref RectangleF p_PrintingArea);
        Boolean DoPrintErtrag(ref RectangleF p_PrintingArea);
    }
}
