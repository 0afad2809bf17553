/*
 * Gives the program a Computer object through a static property that reads it from a shared
 * provider field.
 */
namespace SoccerManagerBackup.My {
    using System;
    
    
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
    internal sealed class MyWpfExtension {
        
        /// <summary>
        /// The provider is created once, when the class is first used, and is shared by every
        /// caller of Computer.
        /// </summary>
        private static MyProject.ThreadSafeObjectProvider<global::Microsoft.VisualBasic.Devices.Computer> s_Computer = new MyProject.ThreadSafeObjectProvider<global::Microsoft.VisualBasic.Devices.Computer>();
        
        internal static global::Microsoft.VisualBasic.Devices.Computer Computer {
            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            get {
                // Each read of Computer asks the provider for its instance.
                return s_Computer.GetInstance;
            }
        }
    }
}
