/*
 * Supplies six named 16×16 icon bitmaps that all come from one getter, so every icon is the same
 * undrawn image.
 */
using System.Drawing;

namespace FilesList
{
    /// <summary>The context menu's command icons: blank placeholders.</summary>
    internal static class Resource1
    {
        /// <summary>
        /// Each read builds a new Bitmap, so every caller gets its own object.
        /// </summary>
        static Bitmap Blank => new Bitmap(16, 16);
        internal static Bitmap 复制 => Blank;
        internal static Bitmap 粘贴 => Blank;
        internal static Bitmap 删除 => Blank;
        internal static Bitmap 新建 => Blank;
        internal static Bitmap 新增栋号 => Blank;
        internal static Bitmap 统计 => Blank;
    }
}
