// Stand-in for the obfuscated string accessors the first commit calls in place of its hidden
// string literals: ResourceStrings.StringTable.U8IPZoo1I(int) (Galnelio.Druck PrintRangeDachzeichnung),
// r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(int) (Galnelio.Auslegung Anschlussklemme/Data.vb) and, through
// Galnelio.Druck.PrintEngine.String, the 2009 form in Galnelio.Druck. It decodes nothing and holds no text:
// each id gives a neutral name made from the id, so a value written and read under the same id
// still matches (also as an XML element or attribute name).
namespace ResourceStrings
{
    public static class StringTable
    {
        public static string U8IPZoo1I(int id)
        {
            return "S" + id.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}

namespace r3a7Jn5eyWbdTV7cy4
{
    public static class EF1Gv3qoSdtl92ZOCB
    {
        public static string U8IPZoo1I(int id)
        {
            return ResourceStrings.StringTable.U8IPZoo1I(id);
        }
    }
}
