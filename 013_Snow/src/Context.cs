/*
 * Wraps a WGL OpenGL rendering context bound to one window handle and converts between window
 * pixels and world coordinates. The constructor gets the window's device context, sets a
 * double-buffered RGBA pixel format and creates the render context, and Dispose deletes it and
 * releases the device context. Each frame goes through Start2D or Start3D, which build an
 * orthographic projection from ZoomNum, Far and Near, make the context current and load projMatrax
 * and modelMatrax, then End2D or End3D, which swap buffers and detach the context. MouseMove and
 * MouseWheel pan and zoom by changing modelMatrax and ZoomNum, which GetPoint and FormPoint use to
 * map points between screen and world. DrawMouse draws a cursor marker with GDI onto any device
 * context.
 */
namespace Snow
{
    using System.Drawing;

    using Grand;

    /// <summary>
    /// Контекст для работы ОпенГЛ.
    /// </summary>
    internal class Context : System.IDisposable
    {
        /// <summary>
        /// Пустой (прозрачный) курсор.
        /// </summary>
        internal static System.Windows.Forms.Cursor BlankCursor = GetBlankCursor();

        /// <summary>
        /// Вернуть курсор.
        /// </summary>
        /// <returns>Курсор.</returns>
        private static System.Windows.Forms.Cursor GetBlankCursor()
        {
            // Builds a 16x16 bitmap cleared to a color with zero alpha, so the icon made from it
            // shows nothing; the static field is filled once, when the class is first used.
            var bmp = new System.Drawing.Bitmap(16, 16);
            var g = System.Drawing.Graphics.FromImage(bmp);
            g.Clear(System.Drawing.Color.FromArgb(0, 0, 0, 0));
            var cur1 = new System.Windows.Forms.Cursor(bmp.GetHicon());
            // The Graphics and Bitmap are only needed to produce the icon handle and are disposed
            // once the cursor exists.
            g.Dispose();
            bmp.Dispose();
            return cur1;
        }

        /// <summary>
        /// Структура от мыши.
        /// </summary>
        internal struct MousePoint
        {
            /// <summary>
            /// Точка.
            /// </summary>
            internal System.Drawing.Point Pt;

            /// <summary>
            /// Тип.
            /// </summary>
            internal int Type;

            /// <summary>
            /// Длинна Тип.
            /// </summary>
            internal int Len1;

            /// <summary>
            /// Длина Тип.
            /// </summary>
            internal int Len2;

            /// <summary>
            /// Инициализация.
            /// </summary>
            /// <param name="pt">Точка.</param>
            /// <param name="tp">Тип.</param>
            /// <param name="len1">Длина Тип1.</param>
            /// <param name="len2">Длина Тип2.</param>
            internal MousePoint(System.Drawing.Point pt, int tp, int len1, int len2)
            {
                // Type selects what DrawMouse draws, Len1 is the half-length of the cross arms and
                // Len2 the half-side of the square, in the device context's units.
                Pt = pt;
                Type = tp;
                Len1 = len1;
                Len2 = len2;
            }
        }

        /// <summary>
        /// Дескриптор устройства внешнего контроля.
        /// </summary>
        private nint fdc;

        /// <summary>
        /// Контекст рендера.
        /// </summary>
        private nint frc;

        /// <summary>
        /// Хэндл
        /// </summary>
        private nint hwnd;

        /// <summary>
        /// Пиксельные данные.
        /// </summary>
        private PixelFormatDescriptor pfd;

        /// <summary>
        /// Перспектива.
        /// </summary>
        internal Matrax3d projMatrax;

        /// <summary>
        /// Список перемещений.
        /// </summary>
        internal Matrax3d modelMatrax;

        /// <summary>
        /// Значение на сколько можно приблизиться.
        /// </summary>
        internal double ZoomNum = 1;

        /// <summary>
        /// Дальность контекста.
        /// </summary>
        internal double Far = 9000;

        /// <summary>
        /// Ближность контекста.
        /// </summary>
        internal double Near = -9000;

        /// <summary>
        /// Инициализация контекста 
        /// </summary>
        /// <param name="handle">Считать хэндл.</param>
        internal Context(nint handle)
        {
            // The window handle is kept so Dispose can release the device context obtained from
            // it.
            hwnd = handle;
            // GL.LoadOpenGL runs before any other GL or WGL call in this constructor.
            GL.LoadOpenGL();
            fdc = Windows.GetDC(hwnd);
            // Asks for a window-drawable, OpenGL-capable, double-buffered RGBA format; double
            // buffering is what lets the SwapBuffers call in End2D and End3D present each frame.
            pfd = new PixelFormatDescriptor
            {
                Flags = PixelFormatDescriptor.FLAGS.PFD_DRAW_TO_WINDOW |
                PixelFormatDescriptor.FLAGS.PFD_SUPPORT_OPENGL |
                PixelFormatDescriptor.FLAGS.PFD_DOUBLEBUFFER,
                PixelType = PixelFormatDescriptor.PIXEL_TYPE.RGBA
            };
            // The pixel format is chosen and set on the device context before wglCreateContext, as
            // WGL requires; wglDescribePixelFormat then fills pfd with the format actually chosen.
            int iPixelformat = GL.ChoosePixelFormat(fdc, pfd);
            GL.SetPixelFormat(fdc, iPixelformat, pfd);
            GL.wglDescribePixelFormat(fdc, iPixelformat, (uint)pfd.Size, pfd);

            // frc is the context that MakeCurrent, Start2D and Start3D bind and that Dispose
            // deletes.
            frc = GL.wglCreateContext(fdc);

            // Only the model matrix is set here; projMatrax stays unset until Start2D or Start3D
            // builds it.
            this.modelMatrax = Matrax3d.Normal;
        }

        /// <summary>
        /// Уничтожить контекст.
        /// </summary>
        public void Dispose()
        {
            // Zeroing frc after cleanup makes a second Dispose do nothing; the device context is
            // released only together with a non-zero render context.
            if (frc != 0)
            {
                GL.wglDeleteContext(frc);
                Windows.ReleaseDC(hwnd, fdc);
                frc = 0;
            }

            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Создать контекст.
        /// </summary>
        internal void CreateContext()
        {
            GL.wglCreateContext(fdc);
        }

        /// <summary>
        /// Вкл сделать текущим.
        /// </summary>
        internal void MakeCurrent()
        {
            // Binds frc to the window's device context on the calling thread; GL calls such as
            // those in SelectionMod need a current context.
            GL.wglMakeCurrent(fdc, frc);
        }

        /// <summary>
        /// Начать работу в 2D.
        /// </summary>
        /// <param name="client">Рабочая область.</param>
        internal void Start2D(Rectangle client)
        {
            // Orthographic projection: the view spans ZoomNum times the client size in world
            // units, centred on the origin, with depth from Near to Far. Example: width 800 and
            // ZoomNum 1 give 2/800 = 0.0025, so x = 400 maps to the right edge; with ZoomNum 0.5
            // only 400 units fit. With Far 9000 and Near -9000 the depth scale is 2/18000 and the
            // offset is 0.
            projMatrax = new Matrax3d(
                2.0D / (ZoomNum * client.Width), 0.0D, 0.0D, 0.0D,
                    0.0D, 2.0D / (ZoomNum * client.Height), 0.0D, 0.0D,
                 0.0D, 0.0D, 2.0D / (Far - Near), -(Far + Near) / (Far - Near), 0.0D, 0.0D, 0.0D, 1.0D);

            GL.wglMakeCurrent(fdc, frc);

            GL.glLoadIdentity();

            // The viewport covers the whole client area, so the projection's -1..1 range fills it.
            GL.glViewport(0, 0, client.Width, client.Height);
            GL.glMatrixMode(GL.GL_PROJECTION);
            GL.glLoadMatrixd(projMatrax.ToArray());
            GL.glMatrixMode(GL.GL_MODELVIEW);
            GL.glLoadMatrixd(modelMatrax.ToArray());

            GL.glClearColor(0.0F, 0.0F, 0.0F, 0.0F);
            GL.glClear(GL.GL_COLOR_BUFFER_BIT);
            // Selects standard alpha blending for the 2D pass; it only affects drawing while
            // GL_BLEND is enabled.
            GL.glBlendFunc(GL.GL_SRC_ALPHA, GL.GL_ONE_MINUS_SRC_ALPHA);

            // The stipple patterns are set here so SelectionMod only has to enable them; the line
            // pattern repeats each bit 3 times.
            GL.glLineStipple(3, 0xAAAA);

            GL.glPolygonStipple(GL.Bsdata);
        }

        /// <summary>
        /// Начать в 3D.
        /// </summary>
        /// <param name="client">Рабочая область.</param>
        internal void Start3D(Rectangle client)
        {
            // Same projection as Start2D, so 2D and 3D passes share one zoom and world scale.
            projMatrax = new Matrax3d(
                2.0D / (ZoomNum * client.Width), 0.0D, 0.0D, 0.0D,
                    0.0D, 2.0D / (ZoomNum * client.Height), 0.0D, 0.0D,
                 0.0D, 0.0D, 2.0D / (Far - Near), -(Far + Near) / (Far - Near), 0.0D, 0.0D, 0.0D, 1.0D);

            GL.wglMakeCurrent(fdc, frc);

            GL.glLoadIdentity();

            GL.glViewport(0, 0, client.Width, client.Height);
            GL.glMatrixMode(GL.GL_PROJECTION);
            GL.glLoadMatrixd(projMatrax.ToArray());
            GL.glMatrixMode(GL.GL_MODELVIEW);
            GL.glLoadMatrixd(modelMatrax.ToArray());

            GL.glClearColor(0.0F, 0.0F, 0.0F, 0.0F);
            GL.glClear(GL.GL_COLOR_BUFFER_BIT);

            // The 3D pass adds depth testing with LEQUAL, so fragments at equal depth still draw,
            // and selects additive blending with GL_ONE instead of the 2D alpha blend.
            GL.glEnable(GL.GL_DEPTH_TEST);
            GL.glDepthFunc(GL.GL_LEQUAL);
            GL.glBlendFunc(GL.GL_SRC_ALPHA, GL.GL_ONE);
            GL.glClear(GL.GL_DEPTH_BUFFER_BIT);
            GL.glClearDepth(1.0D);
        }

        /// <summary>
        /// Пометка конца.
        /// </summary>
        internal void End2D()
        {
            // Flushes pending commands, shows the back buffer and unbinds the context that Start2D
            // bound; GL calls after this have no current context until the next Start or
            // MakeCurrent.
            GL.glFlush();
            Windows.SwapBuffers(fdc);
            GL.wglMakeCurrent(System.IntPtr.Zero, System.IntPtr.Zero);
        }

        /// <summary>
        /// Пометка конца.
        /// </summary>
        internal void End3D()
        {
            // Depth testing is switched off so a later 2D pass on the same context is not
            // depth-tested; the rest matches End2D.
            GL.glDisable(GL.GL_DEPTH_TEST);
            GL.glFlush();
            Windows.SwapBuffers(fdc);
            GL.wglMakeCurrent(System.IntPtr.Zero, System.IntPtr.Zero);
        }

        /// <summary>
        /// Движение мыши.
        /// </summary>
        /// <param name="x">Координата х.</param>
        /// <param name="y">Координата у.</param>
        /// <param name="z">Координата z.</param>
        internal virtual void MouseMove(double x, double y, double z)
        {
            // The projection shows ZoomNum world units per pixel, so scaling by ZoomNum turns a
            // pixel drag into a world-unit pan of the same screen distance at any zoom; z is
            // ignored.
            modelMatrax.Move(ZoomNum * x, ZoomNum * y, 0);
        }

        /// <summary>
        /// Движение колесика.
        /// </summary>
        /// <param name="delta">Дельта.</param>
        /// <param name="pt">Точка.</param>
        /// <param name="client">Рабочая область.</param>
        internal virtual void MouseWheel(int delta, System.Drawing.Point pt, Rectangle client)
        {
            // xx and yy are the cursor's offset from the client centre in world units at the
            // current zoom, with y flipped to point up. Example: width 800, cursor x 600 and
            // ZoomNum 1 give xx = 200.
            double wd = client.Width;
            double hg = client.Height;
            double xx = ZoomNum * (pt.X - (wd * 0.5));
            double yy = ZoomNum * ((hg * 0.5) - pt.Y);
            double znm = 0;
            // Wheel forward zooms in (ZoomNum times 0.67) and shifts by -0.33 of the offset;
            // backward zooms out (times 1.5) and shifts by 0.5; delta 0 leaves zoom and matrix
            // unchanged. Continuing the example, zooming in moves the model by 200 × -0.33 = -66
            // in x.
            if (delta > 0)
            {
                ZoomNum = ZoomNum * 0.67;
                znm = -0.33;
            }
            else if (delta < 0)
            {
                ZoomNum = ZoomNum * 1.5;
                znm = 0.5;
            }

            modelMatrax.Move(xx * znm, yy * znm, 0);
        }

        /// <summary>
        /// Режим выделения.
        /// </summary>
        internal void SelectionMod()
        {
            GL.glEnable(GL.GL_LINE_STIPPLE);
            GL.glEnable(GL.GL_POLYGON_STIPPLE);
        }

        /// <summary>
        /// Конец выделения.
        /// </summary>
        internal void EndSelectionMod()
        {
            GL.glDisable(GL.GL_LINE_STIPPLE);
            GL.glDisable(GL.GL_POLYGON_STIPPLE);
        }

        /// <summary>
        /// Вернуть точки.
        /// </summary>
        /// <param name="client">Рабочая область.</param>
        /// <param name="pt">Точка.</param>
        /// <returns>Точки трехмерные.</returns>
        internal Point3d GetPoint(Rectangle client, System.Drawing.Point pt)
        {
            // Rebuilds the projection from the current ZoomNum instead of reading projMatrax, so
            // the result follows the latest zoom even if no Start call ran since the wheel moved.
            int[] viewp = new int[] { 0, 0, client.Width, client.Height };
            double[] Project =
            {
                 2 / (ZoomNum * client.Width), 0, 0, 0,
                 0, 2 / (ZoomNum * client.Height), 0, 0,
                 0, 0, 2 / (Far - Near), -(Far + Near) / (Far - Near),
                 0, 0, 0, 1
             };
            double[] mview = modelMatrax.ToArray();

            double xx = 0;
            double yy = 0;
            double zz = 0;
            // Window y grows downward while the OpenGL viewport's y grows upward, so pt.Y is
            // flipped against the client height; Near is passed as the window depth.
            GL.gluUnProject(pt.X, (double)viewp[3] - (double)pt.Y, Near, mview, Project, viewp, ref xx, ref yy, ref zz);

            // The unprojected z is dropped, so the returned point always lies in the z = 0 plane.
            return new Point3d(xx, yy, 0);
        }

        /// <summary>
        /// Вернуть точки.
        /// </summary>
        /// <param name="client">Рабочая область.</param>
        /// <param name="pt">Точка.</param>
        /// <returns>Точки трехмерные.</returns>
        internal System.Drawing.Point FormPoint(Rectangle client, Point3d pt)
        {
            // Maps a world point through the model and the last projMatrax into the -1..1 range,
            // then to client pixels with y flipped. Example: width 800, height 600 and projected
            // (0.5, 0.5) give x = (800 + 400)/2 = 600 and y = (600 - 300)/2 = 150.
            var pt2 = projMatrax * (modelMatrax * pt);
            pt2.X = pt2.X * client.Width;
            pt2.Y = pt2.Y * client.Height;
            return new System.Drawing.Point((int)((client.Width + pt2.X) * 0.5), (int)((client.Height - pt2.Y) * 0.5));
        }

        /// <summary>
        /// Нарисовать курсор от мыши.
        /// </summary>
        /// <param name="dc">Внешний контроллер.</param>
        /// <param name="pt">Структура от мыши.</param>
        internal static void DrawMouse(nint dc, MousePoint pt)
        {
            // Type 1 draws a cross, 2 a square and 3 both; 0 or anything above 3 draws nothing.
            if (pt.Type == 0 || pt.Type > 3)
            {
                return;
            }

            // Sets raster operation mode 10 on dc before the lines are drawn; the mode stays set
            // on dc after return.
            Windows.SetROP2(dc, 10);

            if ((pt.Type & 1) == 1)
            {
                // Horizontal and vertical arms reach Len1 on each side of Pt, forming a cross 2 ×
                // Len1 long.
                Windows.MoveTo(dc, pt.Pt.X - pt.Len1, pt.Pt.Y, 0);
                Windows.LineTo(dc, pt.Pt.X + pt.Len1, pt.Pt.Y);

                Windows.MoveTo(dc, pt.Pt.X, pt.Pt.Y - pt.Len1, 0);
                Windows.LineTo(dc, pt.Pt.X, pt.Pt.Y + pt.Len1);
            }

            if ((pt.Type & 2) == 2)
            {
                // Four edges of a square with half-side Len2 around Pt, drawn bottom, right, top,
                // left in device coordinates where y grows down.
                Windows.MoveTo(dc, pt.Pt.X - pt.Len2, pt.Pt.Y + pt.Len2, 0);
                Windows.LineTo(dc, pt.Pt.X + pt.Len2, pt.Pt.Y + pt.Len2);

                Windows.MoveTo(dc, pt.Pt.X + pt.Len2, pt.Pt.Y + pt.Len2, 0);
                Windows.LineTo(dc, pt.Pt.X + pt.Len2, pt.Pt.Y - pt.Len2);

                Windows.MoveTo(dc, pt.Pt.X + pt.Len2, pt.Pt.Y - pt.Len2, 0);
                Windows.LineTo(dc, pt.Pt.X - pt.Len2, pt.Pt.Y - pt.Len2);

                Windows.MoveTo(dc, pt.Pt.X - pt.Len2, pt.Pt.Y - pt.Len2, 0);
                Windows.LineTo(dc, pt.Pt.X - pt.Len2, pt.Pt.Y + pt.Len2);
            }
        }
    }
}
