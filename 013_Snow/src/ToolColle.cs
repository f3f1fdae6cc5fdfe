/*
 * Editing commands that run against an Editor: delete, copy, move, mirror, scale, rotate, explode
 * and repeated text placement. Each command reuses the editor's last selection set and prompts for
 * objects only when that set is null. It then gathers points or input through prompts and returns
 * silently on any status other than OK. Changes sit between StartRecord and EndRecord so they form
 * one undo step. In-place edits record a RevokeModify snapshot before transforming and call
 * Created afterwards, while copy and mirror add transformed copies.
 */
using Grand;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Snow
{
    internal static class ToolColle
    {
        internal static void Delete(Editor t)
        {


            // A non-null last selection set is deleted at once without prompting, and the early
            // return skips the prompt path.
            Entity[] es = t.GetLastSelectionSet();
            if (es != null)
            {
                t.StartRecord();
                t.Remove(es);
                t.EndRecord();
                return;
            }

            //选择对象
            PromptEntitySResult pt = t.SelectEntityS("选择对象");
            if (pt.Status != PromptStatus.OK) return;
            t.StartRecord();
            t.Remove(pt.Value);
            t.EndRecord();
        }


        /// <summary>
        /// 复制图元
        /// </summary>
        /// <param name="t"></param>
        internal static void CopyEntity(Editor t)
        {
            Entity[] es = t.GetLastSelectionSet();
            if (es == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                es = pp.Value;
            }
            //指定基点
            PromptPointResult pt1 = t.GetPoint("指定基点");
            if (pt1.Status != PromptStatus.OK) return;
            // One record spans the whole loop, so every copy placed by this command is undone
            // together.
            t.StartRecord();
            while (true)
            {
                //指定第二点
                PromptPointResult pt2 = t.GetPoint("指定第二点", new CopyEntityJig(pt1.Value, es));
                // The loop ends only on a non-OK point such as a cancel; each accepted second
                // point adds one set of copies.
                if (pt2.Status != PromptStatus.OK) break;
                // The offset is always taken from the fixed base point, not from the previous
                // pick: base (0,0,0) followed by picks (10,0,0) and (20,0,0) gives copies shifted
                // by 10 and by 20.
                Matrax3d m = Matrax3d.CreateTranslated(pt2.Value - pt1.Value);
                // Each entity is copied before it is transformed, so the originals stay where they
                // were.
                Entity[] cs = es.Select(u =>
                {
                    Entity c = u.Copy();
                    c.Transform(m);
                    return c;
                }).ToArray();
                t.AddEntitys(cs);
            }
            t.EndRecord();
        }

        internal static void MoveEntity(Editor t)
        {
            Entity[] es = t.GetLastSelectionSet();
            if (es == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                es = pp.Value;
            }
            //指定基点
            PromptPointResult pt1 = t.GetPoint("指定基点");
            if (pt1.Status != PromptStatus.OK) return;

            //指定第二点
            PromptPointResult pt2 = t.GetPoint("指定第二点", new CopyEntityJig(pt1.Value, es));
            if (pt2.Status != PromptStatus.OK) return;
            t.StartRecord();

            foreach (Entity item in es)
            {
                // The snapshot is taken before Transform so that undo restores the position before
                // the move.
                t.AddRecord(new RevokeModify(item));
                item.Transform(Matrax3d.CreateTranslated(pt2.Value - pt1.Value));
                item.Created();
            }
            t.EndRecord();
        }

        internal static void MirrorEntity(Editor t)
        {
            Entity[] es = t.GetLastSelectionSet();
            if (es == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                es = pp.Value;
            }
            //指定基点
            PromptPointResult pt1 = t.GetPoint("指定基点");
            if (pt1.Status != PromptStatus.OK) return;
            // This jig object, built from the base point, later turns the second point into the
            // mirror matrix, so the same instance must be passed to the prompt.
            CopyEntityJig jig = new CopyEntityJig(pt1.Value, es, 1);
            //指定第二点
            PromptPointResult pt2 = t.GetPoint("指定第二点",jig);
            if (pt2.Status != PromptStatus.OK) return;
            t.StartRecord();

            Matrax3d m = jig.Mirror(pt2.Value);
            Entity[] cs = es.Select(u =>
            {
                Entity c = u.Copy();
                c.Transform(m);
                return c;
            }).ToArray();

            // The mirrored copies are added and the originals are kept.
            t.AddEntitys(cs);
            t.EndRecord();
        }

        /// <summary>
        /// This default factor is shown in the scale prompt and used when the input status is None.
        /// </summary>
        static double Zoom = 0.5;

        internal static void ScaleEntity(Editor t)
        {
            Entity[] ss = t.GetLastSelectionSet();
            if (ss == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                ss = pp.Value;
            }
            //指定基点
            PromptPointResult pt = t.GetPoint("指定基点");
            if (pt.Status != PromptStatus.OK) return;
            //缩放倍数
            PromptInputString pk=t.InputString(string.Format("缩放倍数:<{0}>",Zoom));

            // An OK status parses the typed value, None keeps the default, and any other status
            // aborts. A parsed value of zero or less, such as -2, also aborts.
            double z = Zoom;
            if (pk.Status == PromptStatus.OK)
            {
                z = Utility.Val(pk.Value); if (z <= 0) return;
            }
            else if (pk.Status != PromptStatus.None)
            {
                return;
            }

            // The Z factor is 1, so only X and Y change; the scale matrix sits between a
            // translation by the base point and a translation by its negation.
            Matrax3d m1 = Matrax3d.CreateScaled(z, z, 1);
            Matrax3d m2 = Matrax3d.CreateTranslated(new Vector3d(pt.Value.X, pt.Value.Y, pt.Value.Z)) * m1;

            Matrax3d m3 = Matrax3d.CreateTranslated(new Vector3d(-pt.Value.X, -pt.Value.Y, -pt.Value.Z));

            m2 *= m3;

            t.StartRecord();

            foreach (var item in ss)
            {
                t.AddRecord(new RevokeModify(item));
                item.Transform(m2);
                item.Created();
            }

            t.EndRecord();


        }

        internal static void RotateEntity(Editor t)
        {
            Entity[] ss = t.GetLastSelectionSet();
            if (ss == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                ss = pp.Value;
            }
            //指定基点
            PromptPointResult pt = t.GetPoint("指定基点");
            if (pt.Status != PromptStatus.OK) return;

            Matrax3d m2=new Matrax3d();

            //旋转角度或参照
            PromptInputString je=t.InputString("旋转角度或参照:");
            double v = 0;
            // A typed angle is in degrees and turns about the Z axis: 90 becomes 90/180·π = π/2
            // radians. A value Utility.Val reads as 0 ends the command. Any non-OK status falls
            // through to the reference-point branch.
            if (je.Status == PromptStatus.OK)
            {
                double d = Utility.Val(je.Value);
                if (d == 0) return;
                v = d / 180 * Math.PI;
                Matrax3d m1 = Matrax3d.CreateRotate(new Vector3d(0, 0, 1), v);
                Vector3d v3 = new Vector3d(pt.Value.X, pt.Value.Y, pt.Value.Z);
                m2 = Matrax3d.CreateTranslated(v3) * m1;
                Vector3d v4 = new Vector3d(-pt.Value.X, -pt.Value.Y, -pt.Value.Z);
                Matrax3d m3 = Matrax3d.CreateTranslated(v4);
                m2 *= m3;
            }
            else
            { //指定参照点1
                PromptPointResult pt1 = t.GetPoint("指定参照点1");
                if (pt1.Status != PromptStatus.OK) return;
                //指定参照点2
                PromptPointResult pt2 = t.GetPoint("指定参照点2",pt1.Value);
                if (pt2.Status != PromptStatus.OK) return;

                // Both reference vectors start at the base point; v1 % v2 supplies the rotation
                // axis, and Angle gives the turn between the two vectors.
                Vector3d v1 = pt1.Value - pt.Value;
                Vector3d v2 = pt2.Value - pt.Value;
                Vector3d v3 = v1 % v2;
                
                v=v1.Angle(v2);
                // Angles under 1e-7 radians count as no turn and end the command, for example when
                // both reference points lie in the same direction from the base.
                if (Math.Abs(v) < 0.0000001) return;

                Matrax3d m1 = Matrax3d.CreateRotate(v3, v);
                Vector3d v4 = new Vector3d(pt.Value.X, pt.Value.Y, pt.Value.Z);
                m2 = Matrax3d.CreateTranslated(v4) * m1;
                Vector3d v5 = new Vector3d(-pt.Value.X, -pt.Value.Y, -pt.Value.Z);
                Matrax3d m3 = Matrax3d.CreateTranslated(v5);
                m2 *= m3;
            }

            if (v != 0)
            {
                t.StartRecord();
                foreach (var item in ss)
                {
                    t.AddRecord(new RevokeModify(item));
                    item.Transform(m2);
                    item.Created();
                }

                t.EndRecord();
            }


        }
        /// <summary>
        /// 炸开
        /// </summary>
        /// <param name="t"></param>
        internal static void ExplodeEntity(Editor t)
        {
            Entity[] ss = t.GetLastSelectionSet();
            if (ss == null)
            {
                //选择对象
                PromptEntitySResult pp = t.SelectEntityS("选择对象");
                if (pp.Status != PromptStatus.OK) return;
                ss = pp.Value;
            }

            // Each Explode call appends its pieces to rs. Only the entities whose Explode returned
            // true are collected in es and removed.
            List<Entity> rs = new List<Entity>();
            List<Entity> es = new List<Entity>();
            foreach (var item in ss)
            {
                if ( item.Explode(rs)) es.Add(item);
            }
            
            // When there is nothing to add or remove, no undo record is opened.
            if (es.Count == 0&&rs.Count==0) return;
            t.StartRecord();
            t.AddEntitys(rs);
            t.Remove(es);
            t.EndRecord();
        }




        internal static void DText(Editor t)
        {
            while (true)
            {
                //指定插入点
                AcText tt = new AcText("A", new Point3d(), 200);
                PlaceEntityJig jj = new PlaceEntityJig(tt);
                PromptPointResult pp = t.GetPoint("指定插入点",jj);
                if (pp.Status != PromptStatus.OK) return;
                // The input received at the chosen point becomes the content; a non-OK status at
                // either prompt ends the loop.
                PromptResult p1 = t.ReceiveInput(pp.Value, 200);
                if (p1.Status != PromptStatus.OK) return;

                tt.Text = p1.StringResult;
                tt.Point = pp.Value;
                tt.Xscale = 0.7;
                t.StartRecord();
                t.AddEntity(tt);
                t.EndRecord();
            }
        }



    }
}
