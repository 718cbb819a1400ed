namespace SentCiudad.My;

#pragma warning disable 1591
    
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
internal class MyApplication : Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
    
    public MyApplication() {
    }
}

[global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
internal class MyComputer : Microsoft.VisualBasic.Devices.Computer {
    
    [global::System.Diagnostics.DebuggerHiddenAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public MyComputer() {
    }
}
#pragma warning restore 1591
