namespace SentTipoComprobante.My
{
    using System.Runtime.CompilerServices;
    using System.Diagnostics;
    using System.ComponentModel;
    using System.CodeDom.Compiler;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0"), EditorBrowsableAttribute(EditorBrowsableState.Never)]
    internal class MyComputer : Microsoft.VisualBasic.Devices.Computer
    {
        [EditorBrowsableAttribute(EditorBrowsableState.Never), DebuggerHidden()]
        public MyComputer() : base()
        {
        }
    }
}
