/*
 * Adds an Info property to the WPF application class, wrapping the executing assembly's metadata
 * in a Visual Basic AssemblyInfo object.
 */
#pragma warning disable CS1591

namespace SoccerManagerBackup
{
    using Microsoft.VisualBasic.ApplicationServices;
    using System.Diagnostics;
    using System.Reflection;

    public partial class Application : System.Windows.Application
    {
        internal AssemblyInfo Info
        {
            [DebuggerHidden]
            get
            {
                return new AssemblyInfo(Assembly.GetExecutingAssembly());
            }
        }
    }
}

#pragma warning restore CS1591
