using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Configuration;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace TestEngine.My
{
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"), EditorBrowsable(EditorBrowsableState.Advanced)]
    internal sealed class MySettings : ApplicationSettingsBase
    {
        private static MySettings defaultInstance;

        [MethodImpl(MethodImplOptions.NoInlining)]
        static MySettings()
        {
            defaultInstance = (MySettings)SettingsBase.Synchronized(new MySettings());
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public MySettings()
        {
        }

        public static MySettings Default
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return defaultInstance;
            }
        }

        /// <summary>
        /// Where MoreInfoForm downloads missing components from; by default this machine.
        /// </summary>
        [ApplicationScopedSetting, DefaultSettingValue("http://localhost/downloads/")]
        public string DownloadAddress
        {
            get
            {
                return (string)this["DownloadAddress"];
            }
        }
    }
    [HideModuleName, StandardModule, DebuggerNonUserCode]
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
