/*
 * Declares the project's application-services class, derived from ApplicationBase with an empty
 * constructor, and silences warning 1591 for missing XML comments around it.
 */
#pragma warning disable 1591

namespace MimeLorSourceProgDvb.My {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
    internal partial class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
        public MyApplication() {
        }
    }
}

#pragma warning restore 1591
