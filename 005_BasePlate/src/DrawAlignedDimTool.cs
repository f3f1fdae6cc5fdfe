/*
 * Two-click placement of an aligned dimension: the first left click creates a preview at the
 * snapped point, mouse moves drag its end, and the second click adds it to the document. A right
 * click drops a pending dimension and restarts, or leaves the tool.
 */
using System.Drawing;
using System.Windows.Forms;

using Snow;
using Grand;


namespace BasePlate
{
	class DrawAlignedDimTool : ToolBase
	{
		public override bool Initialization()
		{
			Doc.EndRecord();
			Doc.Reduction();


			Doc.OpenFindPoint(true);
			Doc.SetMouseString3("起点");

			return true;
		}


		public override void LMouseDown(Point pt)
		{
			if (Doc.DynamicEntity == null) {
				var p = Doc.FindPoint().To2d();
				// Both ends start at the same point, so the preview has zero length until
				// MouseMove sets EndPoint.
				Doc.DynamicEntity = new DbAlignedDim(p, p);
				Doc.SetMouseString3("终点");
			}
			else {
				var d = (DbAlignedDim)Doc.DynamicEntity;

				Doc.StartRecord();
				Doc.AddEntity(d);
				Doc.EndRecord();

				Doc.DynamicEntity = null;
			}
		}

		public override void RMouseDown(Point pt)
		{
			if (Doc.DynamicEntity != null) {
				Doc.DynamicEntity = null;
				Doc.setTool(new DrawAlignedDimTool());
			}

			else
				Doc.setTool(null);
		}

		public override void MouseMove(Point pt)
		{
			if (Doc.DynamicEntity != null) {
				var d = (DbAlignedDim)Doc.DynamicEntity;
				d.EndPoint = Doc.FindPoint().To2d();
			}
		}
	}
}
