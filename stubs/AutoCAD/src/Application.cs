// Stand-in for the AutoCAD host (not the real product): Autodesk.AutoCAD.ApplicationServices, one
// document with one in-memory drawing. Alerts go to the command-line log instead of a window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void DocumentLockModeChangedEventHandler(object sender, DocumentLockModeChangedEventArgs e);
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public delegate void BeginDoubleClickEventHandler(object sender, BeginDoubleClickEventArgs e);

    public class DocumentLockModeChangedEventArgs : EventArgs
    {
        internal DocumentLockModeChangedEventArgs(Document d, string command) { Document = d; GlobalCommandName = command; }
        public Document Document { get; }
        public string GlobalCommandName { get; }
        internal bool Vetoed { get; private set; }
        public void Veto() => Vetoed = true;
    }

    public class DocumentCollectionEventArgs : EventArgs
    {
        internal DocumentCollectionEventArgs(Document d) { Document = d; }
        public Document Document { get; }
    }

    public class BeginDoubleClickEventArgs : EventArgs
    {
        internal BeginDoubleClickEventArgs(Point3d p) { Location = p; }
        public Point3d Location { get; }
    }

    public class Document
    {
        internal Document() { Database = new Database(); Editor = new Editor(this); }
        public Database Database { get; }
        public Editor Editor { get; }
        /// <summary>
        /// The name is fixed in this stub; in AutoCAD it is the name of the open drawing.
        /// </summary>
        public string Name => "Drawing1.dwg";
        /// <summary>Runs a command the loaded plug-ins define, once the running command ends; anything else is only logged.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) => global::AutoCAD.Host.Send(command);
    }

    public class DocumentCollection : IEnumerable
    {
        internal DocumentCollection() { MdiActiveDocument = new Document(); }
        public Document MdiActiveDocument { get; internal set; }
        /// <summary>
        /// The count is always 1 here, and MdiActiveDocument is the only document; in AutoCAD it
        /// counts the open documents.
        /// </summary>
        public int Count => 1;
        public event DocumentLockModeChangedEventHandler DocumentLockModeChanged;
        public event DocumentCollectionEventHandler DocumentActivated;
        /// <summary>Tells the handlers a command starts; false when one vetoed it.</summary>
        internal bool Starting(string command)
        {
            var e = new DocumentLockModeChangedEventArgs(MdiActiveDocument, command);
            DocumentLockModeChanged?.Invoke(this, e);
            return !e.Vetoed;
        }
        internal void Activated() => DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(MdiActiveDocument));
        public IEnumerator GetEnumerator() => new[] { MdiActiveDocument }.GetEnumerator();
    }

    public static class Application
    {
        private static global::AutoCAD.Application com;
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        /// <summary>The late-bound application object (ProgId AutoCAD.Application).</summary>
        public static object AcadApplication => com ?? (com = new global::AutoCAD.Application());
        public static event BeginDoubleClickEventHandler BeginDoubleClick;
        internal static void DoubleClick(Point3d p) => BeginDoubleClick?.Invoke(null, new BeginDoubleClickEventArgs(p));
        public static DialogResult ShowModalDialog(Form form) => form.ShowDialog();
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form) => form.ShowDialog(owner);
        public static void ShowAlertDialog(string message) => DocumentManager.MdiActiveDocument.Editor.WriteMessage("alert: " + message);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager => ApplicationServices.Application.DocumentManager;
        public static void ShowAlertDialog(string message) => ApplicationServices.Application.ShowAlertDialog(message);
    }
}

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>Present so that the namespace can be imported; the plug-in uses none of its types.</summary>
    internal static class Placeholder { }
}
