using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using Microsoft.VisualBasic;


namespace DomotixDeezer2.My {
    [GeneratedCodeAttribute("MyTemplate", "8.0.0.0"), EditorBrowsableAttribute(EditorBrowsableState.Never)]
    class MyComputer : Microsoft.VisualBasic.Devices.Computer {
        [DebuggerHiddenAttribute, EditorBrowsableAttribute(EditorBrowsableState.Never)]
        public MyComputer() : 
                base() {
        }
    }
}
