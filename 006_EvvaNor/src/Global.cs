namespace Global
{
    /// <summary>The program's file locations, relative to its folder.</summary>
    public static class SysConfig
    {
        /// <summary>The template print settings (MB_Setup).</summary>
        public static string Path_RPConfig = @"\Doc\config\RPConfig.xml";
    }
}
