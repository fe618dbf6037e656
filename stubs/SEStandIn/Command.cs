// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A command and its mouse: Start raises Activate, Done ends the command (Terminate), each
// bracketed by the application's BeforeCommandRun / AfterCommandRun; a pick
// raises the mouse events with the element under the picked point that passes the locate filter.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Command : FW.Command, FW.ISECommandEx
    {
        private readonly Application _app;
        private bool _done;
        private readonly Mouse _mouse;

        internal Command(Application app, int flags)
        {
            _app = app;
            Flags = flags;
            _mouse = new Mouse(app);
        }

        public int Flags { get; private set; }
        public int CommandID { get { return _app.Commands.IndexOf(this) + 1; } }
        public bool Running { get; private set; }
        public FW.Mouse Mouse { get { return _mouse; } }
        public Mouse StandInMouse { get { return _mouse; } }

        public event FW.ISECommandEvents_ActivateEventHandler Activate;
        public event FW.ISECommandEvents_DeactivateEventHandler Deactivate;
        public event FW.ISECommandEvents_TerminateEventHandler Terminate;
        public event FW.ISECommandEvents_IdleEventHandler Idle;
        public event FW.ISECommandEvents_KeyDownEventHandler KeyDown;
        public event FW.ISECommandEvents_KeyPressEventHandler KeyPress;
        public event FW.ISECommandEvents_KeyUpEventHandler KeyUp;

        public void Start()
        {
            Running = true;
            _done = false;
            _app.Events.RaiseBeforeCommandRun(CommandID);
            if (Activate != null) Activate();
        }

        public bool Done
        {
            get { return _done; }
            set
            {
                if (!value || _done) { _done = value; return; }
                _done = true;
                if (!Running) return;
                Running = false;
                if (Terminate != null) Terminate();
                _app.Events.RaiseAfterCommandRun(CommandID);
            }
        }

        public void RaiseIdle()
        {
            bool more = false;
            if (Running && Idle != null) Idle(0, ref more);
        }

        public void RaiseKeyPress(short key)
        {
            if (KeyDown != null) KeyDown(ref key, 0);
            if (KeyPress != null) KeyPress(ref key);
            if (KeyUp != null) KeyUp(ref key, 0);
        }

        public string UndoTransaction { get; private set; }
        public void BeginUndoTransaction(string Name) { UndoTransaction = Name; }
        public void EndUndoTransaction() { UndoTransaction = null; }
    }

    public partial class Mouse : FW.Mouse
    {
        /// <summary>How far from an element a pick still finds it, in sheet metres.</summary>
        public const double PickTolerance = 0.002;

        private readonly Application _app;
        private readonly List<int> _filter = new List<int>();

        internal Mouse(Application app) { _app = app; }

        public int WindowTypes { get; set; }
        public int LocateMode { get; set; }
        public bool EnabledMove { get; set; }
        public bool EnabledDrag { get; set; }
        public void ClearLocateFilter() { _filter.Clear(); }
        public void AddToLocateFilter(int Filter) { _filter.Add(Filter); }

        public event FW.ISEMouseEvents_MouseEventHandler MouseDown;
        public event FW.ISEMouseEvents_MouseEventHandler MouseUp;
        public event FW.ISEMouseEvents_MouseEventHandler MouseMove;
        public event FW.ISEMouseEvents_MouseEventHandler MouseClick;
        public event FW.ISEMouseEvents_MouseEventHandler MouseDblClick;

        /// <summary>The element under (x, y) on the active document that passes the locate filter, or null.</summary>
        public object Locate(double x, double y)
        {
            var doc = _app.Active;
            var root = doc == null ? null : doc.LocateRoot;
            if (root == null) return null;
            double best = double.PositiveInfinity;
            var e = root.Locate(x, y, _filter, PickTolerance, ref best);
            return e == null ? null : e.Located;
        }

        /// <summary>
        /// A user's pick: button 1 left, 2 right. "click" raises MouseDown, MouseUp and MouseClick;
        /// "down" and "move" raise only that event.
        /// </summary>
        public object Pick(string action, short button, double x, double y)
        {
            object graphic = Locate(x, y);
            object window = _app.ActiveWindow;
            switch (action)
            {
                case "move":
                    if (MouseMove != null) MouseMove(button, 0, x, y, 0.0, window, 0, graphic);
                    break;
                case "down":
                    if (MouseDown != null) MouseDown(button, 0, x, y, 0.0, window, 0, graphic);
                    break;
                default:
                    if (MouseDown != null) MouseDown(button, 0, x, y, 0.0, window, 0, graphic);
                    if (MouseUp != null) MouseUp(button, 0, x, y, 0.0, window, 0, graphic);
                    if (MouseClick != null) MouseClick(button, 0, x, y, 0.0, window, 0, graphic);
                    break;
            }
            return graphic;
        }
    }
}
