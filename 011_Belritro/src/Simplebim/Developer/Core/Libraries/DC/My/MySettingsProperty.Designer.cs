using System.ComponentModel.Design;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using global::Microsoft.VisualBasic;
using global::Microsoft.VisualBasic.CompilerServices;

namespace Belritro.simplebim.Developer.Core.Libraries.DC.My
{
    [HideModuleName]
    [DebuggerNonUserCode]
    [StandardModule]
    internal sealed class MySettingsProperty
    {
        [HelpKeyword("My.Settings")]
        internal static MySettings Settings
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MySettings.Default;
            }
        }
    }
}
