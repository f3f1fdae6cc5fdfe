using System;

namespace Snow
{
    /// <summary>
    /// Marks a plug-in control or tool for the host: ControlName and ImageName put it on a panel,
    /// IsOutBook keeps it out of the drawing book. The host hands in Command (named requests such
    /// as "GetCadDraw", answered with an object) and CreatorEntity (builds an entity by name).
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class SnowAttribute : Attribute
    {
        public string ControlName;
        public string ImageName;
        public bool IsOutBook;

        public static Func<string, object, object> Command;
        public static Func<string, object[], Entity> CreatorEntity;
    }

    /// <summary>
    /// Requests for SnowAttribute.Command whose callers want the current drawing canvas: the
    /// host answers each with its SnowDraw.
    /// </summary>
    public static class Draw
    {
        public const string SaveDWG = "GetCadDraw";
        public const string SetColor = "GetCadDraw";
        public const string ToTable = "GetCadDraw";
    }

    /// <summary>A panel holding the property grid that shows the selected entities.</summary>
    public class EntityPropertyControl : System.Windows.Forms.UserControl
    {
        public System.Windows.Forms.PropertyGrid PropertyGrid { get; } = new System.Windows.Forms.PropertyGrid { Dock = System.Windows.Forms.DockStyle.Fill };

        public EntityPropertyControl()
        {
            Controls.Add(PropertyGrid);
        }
    }
}
