// Nur für die Tests unter Mono, Ergänzung zu omron.update/tests/WpfStandIns.cs: die Bindung aus PresentationFramework,
// die die Prüfregeln (validation) lesen, mit dem Datenobjekt und dem Namen der gebundenen Eigenschaft.
namespace System.Windows
{
    public class PropertyPath
    {
        public string Path { get; set; }
    }
}

namespace System.Windows.Data
{
    public class Binding
    {
        public PropertyPath Path { get; set; }
    }

    public class BindingExpression
    {
        public Binding ParentBinding { get; set; }
        public object DataItem { get; set; }
    }
}
