using System.ComponentModel;
using Microsoft.VisualBasic.ApplicationServices;

namespace DomotixDeezer2.My {
    // NOTE: This file is auto-generated; do not modify it directly.  To make changes,
    // or if you've encountered a compilation error, please go to the Application page
    // of the project Designer ("Properties" under the "Project" menu).
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    class MyApplication : ApplicationBase {
        public MyApplication() {
        }
    }
}
