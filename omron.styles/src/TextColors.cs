using System.Windows.Media;

namespace omron.styles
{
    /// <summary>
    /// Official color scheme for text
    /// </summary>
    public static class TextColors
    {
        /// <summary>
        /// Default text color
        /// </summary>
        public static readonly Color TextDefault = Color.FromRgb(76, 81, 87);
        /// <summary>
        /// Error
        /// </summary>
        public static readonly Color Error = Colors.Red;
    }
}
