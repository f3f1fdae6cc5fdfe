using System;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// 修改: picks entities one at a time until the pick is cancelled, handing each with the picked
    /// point to the edit SetValue gave, inside one undo record a pick. The first argument is the
    /// prompt (a default one for null).
    /// </summary>
    static class XiuGaiTool
    {
        static string prompt;
        static Func<Entity, Editor, Point3d, bool> edit;

        internal static void SetValue(object message, Func<Entity, Editor, Point3d, bool> f)
        {
            prompt = message == null ? "选择要修改的钢筋<右键退出>" : message.ToString();
            edit = f;
        }

        internal static void Draw(Editor t)
        {
            while (true)
            {
                var r = t.SelectEntity(prompt, null);
                if (r.Status != PromptStatus.OK)
                    return;
                t.StartRecord();
                bool done = edit(r.Value, t, r.Point);
                t.EndRecord();
                if (done)
                    t.Draw();
            }
        }
    }
}
