/*
 * Marker attribute for methods; it carries no data.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Snow
{
    [AttributeUsage(AttributeTargets.Method)]
    public class LoadingEvent : System.Attribute
    {
        public LoadingEvent()
        {
        }
    }
}
