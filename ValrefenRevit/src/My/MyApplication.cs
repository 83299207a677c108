using System.Windows;
using Microsoft.VisualBasic.ApplicationServices;

namespace Valrefen.Revit.My
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyApplication : ApplicationBase
    {
    }
}
