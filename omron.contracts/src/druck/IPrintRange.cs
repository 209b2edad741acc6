using System;

namespace omron.contracts.druck
{
    /// <summary>
    /// A range of content that the print engine prints: the engine asks it for pages, orientation
    /// and margins, resets it at the start of a job and lets it print one sheet per call.
    /// </summary>
    public interface IPrintRange
    {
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
    }
}
