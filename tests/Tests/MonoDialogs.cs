using System.Windows.Forms;

namespace Tests
{
    /// <summary>
    /// Mono's file dialog remembers its last folder (MWFConfig, kept in ~/.mono/mwf_config); a
    /// remembered folder that does not exist, such as a program's StartupPath\Projects, makes the
    /// next dialog spin. Tests that answer a file dialog forget it first.
    /// </summary>
    static class MonoDialogs
    {
        public static void ForgetLastFolder()
        {
            typeof(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")?.GetMethod("RemoveClassValue")
                ?.Invoke(null, new object[] { "FileDialog", "LastFolder" });
        }
    }
}
