/*
 * Exposes shared System.Drawing fonts, a brush and a pen. It also collects print ranges, computes
 * the frame rectangle and starts printing, optionally as a preview.
 */
using System.Drawing;

namespace omron.contracts.druck
{
    public interface IPrintEngine
    {
        Font FontText { get; }
        Font FontTextBold { get; }
        Font FontHeadlineSub { get; }
        Brush BrushText { get; }
        Pen PenStandard { get; }

        RectangleF doPrintFrame();
        void addPrintRange(IPrintRange p_PrintRange);
        void startPrinting(bool p_PrintPreview);
    }
}
