/*
 * Wraps Windows OpenGL and GLU entry points for P/Invoke and builds small drawing routines on
 * them, all of which send geometry into whatever GL rendering context is current on the calling
 * thread. Polygon filling uses the GLU tessellator: a tessellator is created, begin, vertex and
 * end callbacks that forward to glBegin, a vertex call and glEnd are registered, the contour's
 * vertices are fed in between the begin and end contour and polygon calls, and the tessellator is
 * deleted afterwards. Polylines, arcs and circles are handed to native routines in Apply.dll with
 * the same three kinds of callbacks, so they also come out as glBegin/glVertex2d/glEnd sequences.
 * Tess2D and Tess2D_Pick keep a point list and pass vertex indices, not copied points, through the
 * tessellator.
 */
using System;
using System.Runtime.InteropServices;
using Grand;

namespace Snow
{
	/// <summary>
	/// Static holder for the bindings and helpers; the GL_ and GLU_ numeric values below are
	/// mutable static fields rather than const, so they are read at run time and any assignment to
	/// one changes it for every caller.
	/// </summary>
	internal static class GL
	{
		#region Win32 OpenGL API (EXTERNAL)
		[DllImport("opengl32.dll")]
		internal static extern int wglDescribePixelFormat(IntPtr hdc, int ipfd, uint cjpfd, [In, MarshalAs(UnmanagedType.LPStruct)] PixelFormatDescriptor ppfd);
		
		/// <summary>
		/// A context is created for a device context, and wglMakeCurrent binds it to the calling
		/// thread; every gl call in this class acts on the context current on that thread.
		/// </summary>
		[DllImport("opengl32.dll")]
		internal static extern IntPtr wglCreateContext(IntPtr hDc);
		
		[DllImport("opengl32.dll")]
		internal static extern bool wglDeleteContext(IntPtr oldContext);
		
		[DllImport("opengl32.dll")]
		internal static extern bool wglMakeCurrent(IntPtr hDc, IntPtr newContext);
		
		/// <summary>
		/// The ub overloads take 0 to 255 per channel, the d overloads 0.0 to 1.0; the
		/// three-component forms set alpha to full.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glColor3ub(Byte red, Byte green, Byte blue );
		
		[DllImport("opengl32.dll")]
		public static extern void glColor4ub(Byte red, Byte green, Byte blue, Byte alpha);
		
		[DllImport("opengl32.dll")]
		public static extern void glColor4d(Double red, Double green, Double blue, Double alpha);
		
		[DllImport("opengl32.dll")]
		public static extern void glColor3d(Double red, Double green, Double blue);
		
		/// <summary>
		/// Push and pop save and restore the top of the current matrix stack, so each push needs a
		/// matching pop.
		/// </summary>
		[DllImport("opengl32.dll")]
		internal static extern void glPopMatrix();
		
		[DllImport("opengl32.dll")]
		internal static extern void glPushMatrix();
		
		[DllImport("opengl32.dll")]
		internal static extern void glTranslated(Double x, Double y, Double z);
		
		[DllImport("opengl32.dll")]
		internal static extern void glRotated(Double angle, Double x, Double y, Double z);
		
		[DllImport("opengl32.dll")]
		internal static extern void glScaled(Double x, Double y, Double z);
		
		/// <summary>
		/// mode takes one of the GL_ drawing mode constants below; each glBegin must be closed by
		/// glEnd, with only vertex and colour style calls between them.
		/// </summary>
		[DllImport("opengl32.dll")]
		internal static extern void glBegin(UInt32 mode);
		
		[DllImport("opengl32.dll")]
		internal static extern void glEnd();
		
		[DllImport("opengl32.dll")]
		internal static extern void glVertex2d(Double x, Double y);
		
		[DllImport("opengl32.dll")]
		internal static extern void glVertex3d(Double x, Double y,Double z);
		
		[DllImport("opengl32.dll")]
		internal static extern void glLoadIdentity();
		
		[DllImport("opengl32.dll")]
		internal static extern void glViewport(Int32 x, Int32 y, Int32 width, Int32 height);
		
		[DllImport("opengl32.dll")]
		internal static extern void glMatrixMode(UInt32 mode);
		
		/// <summary>
		/// Expects 16 values in column-major order.
		/// </summary>
		[DllImport("opengl32.dll")]
		internal static extern void glLoadMatrixd(Double[] m);

		[DllImport("opengl32.dll")]
		public static extern void glClearColor( float red, float green, float blue, float alpha );
		
		[DllImport("opengl32.dll")]
		public static extern void glClear(uint mask);
		
		/// <summary>
		/// With GL_SRC_ALPHA and GL_ONE_MINUS_SRC_ALPHA this gives ordinary alpha blending, which
		/// only applies while GL_BLEND is enabled.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glBlendFunc(uint sfactor, uint dfactor);
		
		[DllImport("opengl32.dll")]
		public static extern void glFlush();
		
		/// <summary>
		/// Each bit of the 16-bit pattern is repeated factor times along the line; the pattern
		/// applies only while GL_LINE_STIPPLE is enabled.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glLineStipple(int factor,UInt16 pattern);
		
		/// <summary>
		/// Reads a 32 by 32 bit mask, 128 bytes, such as Bsdata below; used while
		/// GL_POLYGON_STIPPLE is enabled.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glPolygonStipple(Byte[] mask);
		
		[DllImport("opengl32.dll")]
		public static extern void glEnable(UInt32 cap);
		
		[DllImport("opengl32.dll")]
		public static extern void glDisable(UInt32 cap);
		
		[DllImport("opengl32.dll")]
		public static extern void glMaterialfv(uint face,uint pname,float[] params_notkeyword);

		/// <summary>
		/// For GL_POSITION a fourth value of 0 makes the light directional, otherwise positional.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glLightfv(uint light, uint pname, float[] params_notkeyword);
		
		[DllImport("opengl32.dll")]
		public static extern void glDepthFunc(uint func);
		
		[DllImport("opengl32.dll")]
		public static extern void glClearDepth(double depth);
		
		#endregion
		
		/// <summary>
		/// Module handle kept by LoadOpenGL; IntPtr.Zero means not yet loaded.
		/// </summary>
		private static IntPtr OpenGLLib = IntPtr.Zero;
		/// <summary>
		/// Delegate types whose signatures match native callbacks; an instance handed to native
		/// code must stay reachable as long as native code may call it, which is why the
		/// tessellation methods end with GC.KeepAlive.
		/// </summary>
		public delegate void  Call_Begin(uint mode);

		public delegate void Call_Begin_Data(uint mode, IntPtr dt);
		private delegate void Call_Double2(double x, double y);

		public delegate void Call_End();
		
		private delegate void Call_Uint(uint mode);
		
		public delegate void Call_Vertex(IntPtr dt);

		public delegate void Call_Vertex_Data(IntPtr dt, IntPtr dt2);

		private delegate void Call_Void();
		/// <summary>
		/// Callback identifiers passed as which to gluTessCallback; only BEGIN, VERTEX and END are
		/// registered in this file.
		/// </summary>
		public static int GLU_TESS_BEGIN = 100100;
		public static int GLU_TESS_VERTEX = 100101;
		public static int GLU_TESS_END = 100102;
		public static int GLU_TESS_ERROR = 100103;
		public static int GLU_TESS_EDGE_FLAG = 100104;
		public static int GLU_TESS_COMBINE = 100105;
		public static int GLU_TESS_BEGIN_DATA = 100106;
		public static int GLU_TESS_VERTEX_DATA = 100107;
		public static int GLU_TESS_END_DATA = 100108;
		public static int GLU_TESS_ERROR_DATA = 100109;
		public static int GLU_TESS_EDGE_FLAG_DATA = 100110;
		public static int GLU_TESS_COMBINE_DATA = 100111;

		#region gluTessNew(del) Methods
		/// <summary>
		/// Returns a tessellator handle, zero on failure, which must be released with
		/// gluDeleteTess.
		/// </summary>
		[DllImport("Glu32.dll")]
		public static extern IntPtr gluNewTess();
		
		[DllImport("Glu32.dll")]
		public static extern void gluDeleteTess(IntPtr tess);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessBeginPolygon(IntPtr tess, IntPtr polygonData);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessBeginContour(IntPtr tess);

		/// <summary>
		/// coords carries x, y, z for the tessellator's geometry; data is an opaque pointer that
		/// the tessellator hands back to the vertex callback for that vertex.
		/// </summary>
		[DllImport("Glu32.dll")]
		public static extern void gluTessVertex(IntPtr tess, double[] coords, IntPtr data);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessEndContour(IntPtr tess);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessEndPolygon(IntPtr tess);

		// (Tube,Cone)
		[DllImport("Glu32.dll")]
		public static extern void gluCylinder(IntPtr qobj, double baseRadius, double topRadius, double height, int slices, int stacks);

		/// <summary>
		/// Creates a quadric object for gluCylinder; release it with gluDeleteQuadric.
		/// </summary>
		[DllImport("Glu32.dll")]
		public static extern IntPtr gluNewQuadric();

		[DllImport("Glu32.dll")]
		public static extern void gluDeleteQuadric(IntPtr state);
		
		/// <summary>
		/// The overloads differ only in delegate type, so the marshaler passes a function pointer
		/// of the matching signature; pick the overload whose delegate fits the callback id.
		/// </summary>
		[DllImport("Glu32.dll")]
		public static extern void gluTessCallback(IntPtr tess, int which, GL.Call_Begin callback);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessCallback(IntPtr tess, int which, GL.Call_End callback);
		
		[DllImport("Glu32.dll")]
		public static extern void gluTessCallback(IntPtr tess, int which, GL.Call_Vertex callback);

		[DllImport("Glu32.dll")]
		public static extern void gluTessCallback(IntPtr tess, int which, GL.Call_Begin_Data callback);


		[DllImport("Glu32.dll")]
		public static extern void gluTessCallback(IntPtr tess, int which, GL.Call_Vertex_Data callback);
		#endregion

		#region "gluUnProject"
		/// <summary>
		/// Maps a window position, with winz as depth from 0 to 1, back to object space using
		/// 16-element model and projection matrices and a 4-element viewport; the result is written
		/// through the ref arguments.
		/// </summary>
		[DllImport("Glu32.dll")]
		public static extern void gluUnProject(
			double winx, double winy, double winz,
			double[] modelMatrix, double[] projMatrix, int[] viewport,
			ref double objx, ref double objy, ref double objz);
		#endregion "gluUnProject"

		#region Native drawing helpers
		/// <summary>
		/// Each native helper receives begin, vertex and end callbacks; the wrappers below bind
		/// them to glBegin, glVertex2d(x, y) and glEnd, so the output lands in the current context.
		/// </summary>
		[DllImport("Apply.dll", EntryPoint = "DrawPolyLine")]
		private static extern void mDrawPolyLine(Point2d[] pts, int length, bool Closed, double lineWidth,
			Call_Uint begin, Call_Double2 vertex, Call_Void end);

		[DllImport("Apply.dll", EntryPoint = "DrawPolyLineBulge")]
		private static extern void mDrawPolyLineBulge(PolyPoint[] pts, int length, bool Closed, double lineWidth,
			Call_Uint begin, Call_Double2 vertex, Call_Void end);

		[DllImport("Apply.dll", EntryPoint = "DrawArcBulge")]
		private static extern void mDrawArcBulge(Point2d spt, Point2d ept, double bulge,
			Call_Uint begin, Call_Double2 vertex, Call_Void end);

		[DllImport("Apply.dll", EntryPoint = "DrawArcBulgeWidth")]
		private static extern void mDrawArcBulgeWidth(Point2d spt, Point2d ept, double bulge, double lineWidth,
			Call_Uint begin, Call_Double2 vertex, Call_Void end);

		[DllImport("Apply.dll", EntryPoint = "DrawCircle")]
		private static extern void mDrawCircle(double r, int frac,
			Call_Uint begin, Call_Double2 vertex, Call_Void end);
		#endregion Native drawing helpers
		
		#region "gl(uint mode)" mode constants
		public static uint GL_POINTS         = 0x0000; // Draws a series of points
		public static uint GL_LINES          = 0x0001; // Draws separate lines between pairs of points.
		public static uint GL_LINE_LOOP      = 0x0002; // Draws a closed series of connected lines.
		public static uint GL_LINE_STRIP     = 0x0003; // Draws a line strip. Does not connect the first and last points.
		public static uint GL_TRIANGLES      = 0x0004; // Draws triangles between sets of three points.
		public static uint GL_TRIANGLE_STRIP = 0x0005; // Draws a strip of triangles sharing edges. Requires at least 3 points.
		public static uint GL_TRIANGLE_FAN   = 0x0006; // Draws triangles around the first point. Requires at least 3 points.
		public static uint GL_QUADS          = 0x0007; // Draws a quadrilateral for each group of four vertices.
		public static uint GL_QUAD_STRIP     = 0x0008; // Draws a strip of quadrilaterals.
		public static uint GL_POLYGON        = 0x0009; // Draws a polygon.
		public static uint GL_MODELVIEW      = 0x1700; // Adjusts the modelview matrix.
		public static uint GL_PROJECTION     = 0x1701; // Adjusts the projection matrix.
		public static uint GL_COLOR_BUFFER_BIT = 0x00004000;
		public static uint GL_SRC_ALPHA      = 0x0302;
		public static uint GL_ONE_MINUS_SRC_ALPHA = 0x0303;
		public static uint GL_LINE_STIPPLE   = 0x0B24;
		public static uint GL_BLEND          = 0x0BE2;
		public static uint GL_COMPILE        = 0x1300;
		public static uint GL_POLYGON_STIPPLE = 0x0B42;
		#endregion "gl(uint mode)" mode constants
		
		#region win32 methods
		/// <summary>
		/// Loads the library once per process; after a successful load later calls return at once,
		/// and if the load returns IntPtr.Zero the next call tries again.
		/// </summary>
		internal static void LoadOpenGL()
		{
			if(OpenGLLib != IntPtr.Zero)
				return;
			OpenGLLib = Windows.LoadLibrary("opengl32.dll");
		}
		#endregion win32 methods
		
		#region wgl methods
		internal static bool SetPixelFormat(IntPtr dc, int format, PixelFormatDescriptor pfd)
		{
			return Windows.SetPixelFormat(dc, format, pfd);
		}

		/// <summary>
		/// The descriptor is pinned so its address stays fixed while the native call reads it, and
		/// the handle is freed in finally even if the call throws; 0 is returned when no format
		/// matches.
		/// </summary>
		internal static int ChoosePixelFormat(IntPtr dc, PixelFormatDescriptor pfd)
		{
			int rv = 0;
			GCHandle pfdHandle = GCHandle.Alloc(pfd, GCHandleType.Pinned);

			try
			{
				rv = Windows.ChoosePixelFormat(dc, pfdHandle.AddrOfPinnedObject());
			}
			finally
			{
				pfdHandle.Free();
			}
			return rv;
		}
		#endregion wgl methods
		
		/// <summary>
		/// Convenience overloads that unpack a point into the raw coordinate calls.
		/// </summary>
		internal static void glVertex2d(Point2d pt) {
			glVertex2d(pt.X, pt.Y);
		}

		internal static void glVertex3d(Point3d pt) {
			glVertex3d(pt.X, pt.Y, pt.Z);
		}

		/// <summary>
		/// Tessellator vertex callback for data pointers that address a Point2d in unmanaged
		/// memory; a zero pointer is skipped and emits no vertex.
		/// </summary>
		private static void _Vertex2D(IntPtr dt) {
			if(dt== IntPtr.Zero) return;
			Point2d pt = (Point2d)Marshal.PtrToStructure(dt, typeof(Point2d) );
			glVertex2d(pt.X, pt.Y);
		}

		/// <summary>
		/// Same as _Vertex2D for Point3d; FillPolygon(IList&lt;Point3d&gt;) registers it.
		/// </summary>
		private static void _Vertex3D(IntPtr dt) {
			if(dt== IntPtr.Zero) return;
			Point3d pt = (Point3d)Marshal.PtrToStructure(dt, typeof(Point3d));
			glVertex3d(pt.X,pt.Y,pt.Z);
		}

		internal static void FillPolygon(System.Collections.Generic.IList<Point2d> pts) {
		}

		/// <summary>
		/// A null list or fewer than three points draws nothing. Each vertex gets its own 24-byte
		/// unmanaged block, room for three doubles, holding a copy of the point; the tessellator
		/// passes that pointer back to _Vertex3D, which reads the point and calls glVertex3d.
		/// </summary>
		internal static void FillPolygon(System.Collections.Generic.IList<Point3d> pts) {
			if(pts == null || pts.Count < 3) return;
			IntPtr[] ptrs = new IntPtr[pts.Count];
			IntPtr tess =  GL.gluNewTess();
			Call_Begin beginCb = new Call_Begin(GL.glBegin);
			Call_Vertex vertexCb = new Call_Vertex(GL._Vertex3D);
			Call_End endCb = new Call_End(GL.glEnd);
			// Whatever triangles, strips or fans the tessellator produces are emitted as
			// glBegin(mode), vertices, glEnd through these three callbacks.
			GL.gluTessCallback(tess, GLU_TESS_BEGIN, beginCb);
			GL.gluTessCallback(tess, GLU_TESS_VERTEX, vertexCb);
			GL.gluTessCallback(tess, GLU_TESS_END, endCb);

			// GLU requires this nesting: begin polygon, begin contour, vertices, end contour, end
			// polygon.
			GL.gluTessBeginPolygon(tess, IntPtr.Zero);
			GL.gluTessBeginContour(tess);
			int i;
			Point3d pt;
			IntPtr dt;
			for(i = 0; i < pts.Count; i ++) {
				pt = pts[i];
				dt = Marshal.AllocHGlobal(24);
				Marshal.StructureToPtr(pt, dt, true);
				GL.gluTessVertex(tess, new double[]{pt.X, pt.Y, pt.Z}, dt);
				ptrs[i] = dt;
			}
			// The tessellation and all callback invocations happen during gluTessEndPolygon, so
			// the vertex blocks must still be valid here.
			GL.gluTessEndContour(tess);
			GL.gluTessEndPolygon(tess);
			GL.gluDeleteTess(tess);
			// Keeps the delegates from being collected until the tessellator that held their
			// function pointers has been deleted.
			GC.KeepAlive(beginCb);
			GC.KeepAlive(vertexCb);
			GC.KeepAlive(endCb);
			// Unmanaged blocks are released only after the tessellator is gone and can no longer
			// call back with them.
			foreach(IntPtr di in ptrs)
				Marshal.FreeHGlobal(di);
		}

		/// <summary>
		/// pts must not be null, since its Length is read before the native call; the count is
		/// passed separately because the native side receives a bare array.
		/// </summary>
		internal static void DrawPolyLine(Point2d[] pts,bool Closed,double lineWidth) {
			mDrawPolyLine(pts, pts.Length, Closed, lineWidth,
				new Call_Uint(glBegin),
				new Call_Double2(glVertex2d),
				new Call_Void(glEnd)
				);
		}

		/// <summary>
		/// Same as the Point2d overload but takes PolyPoint entries and uses the bulge-aware native
		/// routine.
		/// </summary>
		internal static void DrawPolyLine(PolyPoint[] pts, bool Closed, double lineWidth) {
			mDrawPolyLineBulge(pts, pts.Length, Closed, lineWidth,
				new Call_Uint(glBegin),
				new Call_Double2(glVertex2d),
				new Call_Void(glEnd)
				);
		}

		/// <summary>
		/// Arc from spt to ept shaped by bulge; the next overload adds a line width.
		/// </summary>
		internal static void DrawArc(Point2d spt, Point2d ept, double bulge) {
			mDrawArcBulge(spt, ept, bulge,
				new Call_Uint(glBegin),
				new Call_Double2(glVertex2d),
				new Call_Void(glEnd)
				);
		}

		internal static void DrawArc(Point2d spt, Point2d ept, double bulge, double lineWidth) {
			mDrawArcBulgeWidth(spt, ept, bulge, lineWidth,
				new Call_Uint(glBegin),
				new Call_Double2(glVertex2d),
				new Call_Void(glEnd)
				);
		}


		/// <summary>
		/// r and frac are passed through unchanged to the native routine.
		/// </summary>
		internal static void DrawCircle(double r,int frac) {
		mDrawCircle(r, frac,
				new Call_Uint(glBegin),
				new Call_Double2(glVertex2d),
				new Call_Void(glEnd)
				);
		}


		/// <summary>
		/// Draws an arc centred on the origin of the current modelview, angles in radians. A ta of
		/// zero or less draws nothing, a negative r is made positive, and frac below 2 is raised to
		/// 2.
		/// </summary>
		internal static void DrawArc(double r, double sa, double ta, int frac) {
			if(ta <= 0) return;
			if(r < 0) r = -r;
			if(frac < 2) frac = 2;
			// Step between vertices; frac = 4 gives pi/2.
			double getflatangle = (Math.PI * 2) / frac;
			double i = sa;
			double sweepAngle = sa + ta;
			GL.glBegin(GL.GL_LINE_STRIP);
			// Example: sa = 0, ta = pi, frac = 4 emits (r, 0) and (0, r), stops when i reaches pi,
			// then adds (-r, 0) below.
			while(i< sweepAngle)
			{
				GL.glVertex2d(r*Math.Cos(i), r*Math.Sin(i));
				i += getflatangle;
			}
			// The closing vertex lands exactly on sa + ta, so the arc ends in the right place even
			// when ta is not a whole number of steps.
			GL.glVertex2d(r*Math.Cos(sweepAngle), r*Math.Sin(sweepAngle));
			GL.glEnd();

		}


		#region DrawBitmap and related methods
		/// <summary>
		/// Width comes from dimension 1 and height from dimension 0, so the array is indexed [row,
		/// column, channel]; float[2,5,3] gives w = 5, h = 2. The image starts at the raster
		/// position set from pt through the current matrices, and the format value 0x1907 equals
		/// GL_RGB declared below.
		/// </summary>
		internal static void DrawBitmap(Point3d pt, float[,,] pixels) {
			// Pixels are RGB floats in the range [0.0 to 1.0].
			glPixelStorei(0x0CF5, 4);
			glRasterPos3d(pt.X, pt.Y, pt.Z);
			int w = pixels.GetLength(1);
			int h = pixels.GetLength(0);
			glDrawPixels(w, h, 0x1907, 0x1406, pixels);
		}

		[DllImport("opengl32.dll")]
		private static extern void glPixelStorei(uint pname, int param);
		
		[DllImport("opengl32.dll")]
		private static extern void glRasterPos3d(double x, double y, double z);
		
		[DllImport("opengl32.dll")]
		private static extern void glDrawPixels(int width, int height, uint format,
													uint type, float[,,] pixels);
		#endregion DrawBitmap and related methods

		#region "  glTexImage2D"
		/// <summary>
		/// The byte[] overload uploads a managed buffer; the IntPtr overload lets the caller pass
		/// unmanaged memory or IntPtr.Zero.
		/// </summary>
		[DllImport("opengl32.dll")]
		internal static extern void glTexImage2D(uint target,
			int level,
			int internalformat,
			int width, int height, int border,
			uint format, uint type, byte[] pixels);

		[DllImport("opengl32.dll")]
		internal static extern void glTexImage2D(uint target,
			int level,
			int internalformat,
			int width, int height, int border,
			uint format, uint type, IntPtr pixels);
		#endregion "  glTexImage2D"

		#region "glGenTexture"
		#region "  glGenTextures"
		/// <summary>
		/// n texture names are written into the array, which must hold at least n entries;
		/// glDeleteTextures reads the same way.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern void glGenTextures(Int32 n, uint[] textures);
		#endregion "  glGenTextures"

		#region "  glDeleteTexture"
		[DllImport("opengl32.dll")]
		public static extern void glDeleteTextures(Int32 n, uint[] textures);
		#endregion "  glDeleteTexture"

		#region "  glBindTexture"
		[DllImport("opengl32.dll")]
		public static extern void glBindTexture(uint target, uint texture);
		#endregion "  glBindTexture"

		#region "  glTexParameter"
		[DllImport("opengl32.dll")]
		public static extern void glTexParameteri(uint target, uint pname, uint param);
		#endregion "  glTexParameter"
		#endregion "glGenTexture"

		#region glDelete... Lists
		[DllImport("opengl32.dll")]
		public static extern void glDeleteLists(uint list, int range);
		#endregion glDelete... Lists
		#region "glList"
		#region "  glGenLists"
		/// <summary>
		/// Returns the first of range consecutive display list names, 0 on failure; glNewList with
		/// GL_COMPILE records commands until glEndList, and glCallList replays them.
		/// </summary>
		[DllImport("opengl32.dll")]
		public static extern uint glGenLists(int range);
		#endregion "  glGenLists"

		#region "  glNewList"
		[DllImport("opengl32.dll")]
		public static extern void glNewList(uint list, uint mode);
		#endregion "  glNewList"

		#region "  glEndList"
		[DllImport("opengl32.dll")]
		public static extern void glEndList();
		#endregion "  glEndList"

		#region "  glCallList"
		[DllImport("opengl32.dll")]
		public static extern void glCallList(uint list);
		#endregion "  glCallList"
		#endregion "glList"
		/// <summary>
		/// 128 bytes, the 32 by 32 bit mask size glPolygonStipple reads.
		/// </summary>
		public static byte[] Bsdata = {
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc,
		0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc, 0x33,0x33,0x33,0x33, 0xcc,0xcc,0xcc,0xcc};

		#region DrawBuffers
		public static uint GL_FRONT = 0x0404;
		public static uint GL_EMISSION = 0x1600;
		#endregion DrawBuffers

		#region glLighting, glEnable
		public static uint GL_LIGHTING = 0x0B50;
		/// <summary>
		/// GL_LIGHT0 must be enabled separately from GL_LIGHTING for that light to contribute.
		/// </summary>
		public static uint GL_LIGHT0 = 0x4000;
		// for glLightfv
		public static uint GL_AMBIENT = 0x1200;
		public static uint GL_DIFFUSE = 0x1201;
		public static uint GL_SPECULAR = 0x1202;
		public static uint GL_POSITION = 0x1203;
		#endregion

		// Blending factor.
		public static uint GL_ONE = 1;

		#region Z-Compare and z-test
		/// <summary> For glEnable </summary>
		public static uint GL_DEPTH_TEST = 0x0B71;
		
		/// <summary> For GlDepthFunc </summary>
		public static uint GL_LEQUAL = 0x0203;
		
		/// <summary> For glClear on the z-buffer </summary>
		public static uint GL_DEPTH_BUFFER_BIT = 0x0100;
		#endregion Z-Compare and z-test

		#region Texture methods
		/// <summary>Texture identifier for Texture2d</summary>
		public static uint GL_TEXTURE_2D = 0x0DE1;
		
		/// <summary>Format of texture data </summary>
		public static uint GL_RGB = 0x1907;
		/// <summary>Format of texture data </summary>
		public static uint GL_RGBA = 0x1908;
		/// <summary> Type of texture data </summary>
		public static uint GL_UNSIGNED_BYTE = 0x1401;

		/// <summary>Texture parameter identifier.</summary>
		public static uint GL_TEXTURE_WRAP_S = 0x2802;
		/// <summary>Texture parameter identifier.</summary>
		public static uint GL_TEXTURE_WRAP_T = 0x2803;
		/// <summary>Texture parameter wrap type for GL_TEXTURE_WRAP_x.</summary>
		public static uint GL_REPEAT = 0x2901;

		/// <summary>Texture parameter identifier</summary>
		public static uint GL_TEXTURE_MAG_FILTER = 0x2800;
		/// <summary>Texture parameter identifier</summary>
		public static uint GL_TEXTURE_MIN_FILTER = 0x2801;
		/// <summary>Texture parameter magnifaction filter.</summary>
		public static uint GL_LINEAR = 0x2601;
		#endregion Texture methods
	}

	/// <summary>
	/// Fills a 2D polygon through the GLU tessellator; the list is held by reference, so changes
	/// made to it before Draw are what gets drawn.
	/// </summary>
	internal class Tess2D
	{
		private System.Collections.Generic.IList<Point2d> mPts;
		public Tess2D(System.Collections.Generic.IList<Point2d> pts) {
			this.mPts = pts;
		}
		
		/// <summary>
		/// Returns without drawing for a null or short list or when no tessellator can be created;
		/// otherwise follows the same begin, contour, vertex, end sequence as FillPolygon, with z
		/// fixed at 0.
		/// </summary>
		public virtual void Draw() {
			if(mPts == null || mPts.Count < 3) return;
			IntPtr tess =  GL.gluNewTess();
			if(tess == System.IntPtr.Zero) return;
			GL.Call_Begin beginCb = new GL.Call_Begin(GL.glBegin);
			GL.Call_Vertex vertexCb = new GL.Call_Vertex(SetPoint);
			GL.Call_End endCb = new GL.Call_End(GL.glEnd);
			GL.gluTessCallback(tess, GL.GLU_TESS_BEGIN, beginCb);
			GL.gluTessCallback(tess, GL.GLU_TESS_VERTEX, vertexCb);
			GL.gluTessCallback(tess, GL.GLU_TESS_END, endCb);
			GL.gluTessBeginPolygon(tess, IntPtr.Zero);
			GL.gluTessBeginContour(tess);
			for(int i = 0; i < mPts.Count; i ++) {
				Point2d pt = mPts[i];
				// The vertex index itself is passed as the data pointer, so no unmanaged memory is
				// allocated; SetPoint turns it back into an index.
				GL.gluTessVertex(tess, new double[]{pt.X, pt.Y, 0}, new IntPtr(i));
			}
			GL.gluTessEndContour(tess);
			GL.gluTessEndPolygon(tess);
			GL.gluDeleteTess(tess);
			GC.KeepAlive(beginCb);
			GC.KeepAlive(vertexCb);
			GC.KeepAlive(endCb);
		}
		
		/// <summary>
		/// Recovers the index from the pointer value, e.g. a pointer of 3 looks up mPts[3], and
		/// emits that point.
		/// </summary>
		private void SetPoint(IntPtr dt) {
			int i = dt.ToInt32();
			Point2d v = mPts[i];
			GL.glVertex2d(v.X, v.Y);
		}
	}
	
	/// <summary>
	/// Holds its own point list and fills it the same way Tess2D does, with indices as tessellator
	/// data.
	/// </summary>
	internal class Tess2D_Pick
	{
		private System.Collections.Generic.IList<Point2d> mPts;
		public Tess2D_Pick(System.Collections.Generic.IList<Point2d> pts) {
			this.mPts = pts;
		}
		
		/// <summary>
		/// Same steps and early returns as Tess2D.Draw.
		/// </summary>
		public virtual void Draw() {
			if(mPts == null || mPts.Count < 3) return;
			IntPtr tess =  GL.gluNewTess();
			if(tess == System.IntPtr.Zero) return;
			GL.Call_Begin beginCb = new GL.Call_Begin(GL.glBegin);
			GL.Call_Vertex vertexCb = new GL.Call_Vertex(SetPoint);
			GL.Call_End endCb = new GL.Call_End(GL.glEnd);
			GL.gluTessCallback(tess, GL.GLU_TESS_BEGIN, beginCb);
			GL.gluTessCallback(tess, GL.GLU_TESS_VERTEX, vertexCb);
			GL.gluTessCallback(tess, GL.GLU_TESS_END, endCb);
			GL.gluTessBeginPolygon(tess, IntPtr.Zero);
			GL.gluTessBeginContour(tess);
			for(int i = 0; i < mPts.Count; i ++) {
				Point2d pt = mPts[i];
				GL.gluTessVertex(tess, new double[]{pt.X, pt.Y, 0}, new IntPtr(i));
			}
			GL.gluTessEndContour(tess);
			GL.gluTessEndPolygon(tess);
			GL.gluDeleteTess(tess);
			GC.KeepAlive(beginCb);
			GC.KeepAlive(vertexCb);
			GC.KeepAlive(endCb);
		}
		
		/// <summary>
		/// Converts the pointer back to a list index and emits that point as a 2D vertex.
		/// </summary>
		private void SetPoint(IntPtr dt) {
			int i = dt.ToInt32();
			Point2d v = mPts[i];
			GL.glVertex2d(v.X, v.Y);
		}
	}

}
