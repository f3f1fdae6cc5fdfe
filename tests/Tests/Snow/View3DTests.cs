/*
 * Hosts a SnowDraw3D in a shown form and checks that a left-button drag turns its model matrix. It
 * then calls libGL directly to check two things: ending a translucent blend leaves depth testing
 * enabled, and SetColor writes the emission material on OpenGL's 0 to 1 scale.
 */
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Grand;
using Snow;
using Xunit;

namespace Tests.Snow
{
    public class View3DTests
    {
        [DllImport("libGL.so.1")]
        static extern byte glIsEnabled(uint cap);
        [DllImport("libGL.so.1")]
        static extern void glGetMaterialfv(uint face, uint pname, float[] values);

        class View : SnowDraw3D
        {
            /// <summary>
            /// Calls the protected mouse handlers directly: a left press at (100,100), then a move
            /// by (dx,dy) with the button still held.
            /// </summary>
            public void Drag(int dx, int dy)
            {
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0));
                OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, 100 + dx, 100 + dy, 0));
            }
        }

        [Fact]
        public void DrawsAndRotatesWithTheMouse()
        {
            using (var form = new Form { ClientSize = new Size(400, 300) })
            using (var v = new View { Dock = DockStyle.Fill })
            {
                form.Controls.Add(v);
                form.Show();
                v.AddEntity(new DbLine(new Point3d(0, 0, 0), new Point3d(100, 100, 100)));
                v.View(1);
                v.Draw();
                // Mapping the same point through the model matrix before and after the drag shows
                // whether the view turned.
                var before = v.mContext.modelMatrax * new Point3d(100, 0, 0);
                v.Drag(30, 0);
                var after = v.mContext.modelMatrax * new Point3d(100, 0, 0);
                Assert.True((after - before).Length() > 10, "a 30 px drag turns the view");

                // A translucent colour's depth-test pause ends with its blend.
                v.mContext.Start3D(v.ClientRectangle);
                var g = new Geometry(null) { is3D = true };
                Geometry.SetBlendColor(g, Color.FromArgb(128, Color.Red));
                Geometry.EndBlendColor(g);
                bool depth = glIsEnabled(GL.GL_DEPTH_TEST) != 0;
                // A colour's channels reach the emission material on OpenGL's 0 to 1 scale.
                g.SetColor(Color.FromArgb(204, 102, 51));
                // 204, 102 and 51 divided by 255 give 0.8, 0.4 and 0.2, with alpha 1. The material
                // is read before End3D, while the 3D drawing started above is still open.
                float[] emission = new float[4];
                glGetMaterialfv(GL.GL_FRONT, GL.GL_EMISSION, emission);
                v.mContext.End3D();
                Assert.True(depth);
                Assert.Equal(new[] { 0.8f, 0.4f, 0.2f, 1f }, emission);
            }
        }
    }
}
