namespace BasePlate.Properties
{
    /// <summary>
    /// The images, icon, file extension and licence assembly in Resources.resx. The images are blank
    /// placeholders; Silver is the dongle stand-in built from stubs/Licence.
    /// </summary>
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        private static System.Globalization.CultureInfo resourceCulture;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new System.Resources.ResourceManager("BasePlate.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static System.Drawing.Bitmap A大
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("A大", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap A小
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("A小", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c1
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c1", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c3
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c3", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c4
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c4", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c5
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c5", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c6
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c6", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c7
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c7", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap c8
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("c8", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap cad
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("cad", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap chart
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("chart", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap copy
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("copy", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap cubes1
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("cubes1", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap cubes2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("cubes2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap file_edit2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("file_edit2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap left
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("left", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap left2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("left2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap open
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("open", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap paste
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("paste", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap print1
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("print1", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap redo
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("redo", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap redo2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("redo2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap s7
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("s7", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap save1
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("save1", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap table2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("table2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap tableto
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("tableto", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap text_dropcaps
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("text_dropcaps", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap undo
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("undo", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap undo2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("undo2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 圆2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("圆2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 墙
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("墙", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 墙线
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("墙线", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 对角
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("对角", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 引线
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("引线", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 弧
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("弧", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 弧2
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("弧2", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 打断
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("打断", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 拾取
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("拾取", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 柱
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("柱", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 柱线
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("柱线", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 标高
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("标高", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 框选
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("框选", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 梁
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("梁", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 梁线
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("梁线", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 点布
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("点布", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap 连接
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("连接", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap loading
        {
            get
            {
                return (System.Drawing.Bitmap)ResourceManager.GetObject("loading", resourceCulture);
            }
        }

        internal static System.Drawing.Icon EGC
        {
            get
            {
                return (System.Drawing.Icon)ResourceManager.GetObject("EGC", resourceCulture);
            }
        }

        internal static string SaveFileCCC
        {
            get
            {
                return ResourceManager.GetString("SaveFileCCC", resourceCulture);
            }
        }

        internal static byte[] Silver
        {
            get
            {
                return (byte[])ResourceManager.GetObject("Silver", resourceCulture);
            }
        }
    }
}
