// Stand-in declarations for Solid Edge's command and mouse objects (framework type library;
// Solid Edge is not rebuilt). Events are plain managed events on the interfaces, so the tools'
// WithEvents/Handles and AddHandler bind to the SE stand-in (stubs/SEStandIn).
namespace SolidEdgeFramework_VALRETIA
{
    using System;

    public delegate void ISECommandEvents_ActivateEventHandler();
    public delegate void ISECommandEvents_DeactivateEventHandler();
    public delegate void ISECommandEvents_TerminateEventHandler();
    public delegate void ISECommandEvents_IdleEventHandler(int lCount, ref bool pbMore);
    public delegate void ISECommandEvents_KeyDownEventHandler(ref short KeyCode, short Shift);
    public delegate void ISECommandEvents_KeyPressEventHandler(ref short KeyAscii);
    public delegate void ISECommandEvents_KeyUpEventHandler(ref short KeyCode, short Shift);
    public delegate void ISEMouseEvents_MouseEventHandler(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, int lKeyPointType, object pGraphicDispatch);
    public delegate void ISEApplicationEvents_CommandRunEventHandler(int theCommandID);

    public partial interface DISECommand
    {
        Mouse Mouse { get; }
        bool Done { get; set; }
        int CommandID { get; }
        void Start();
    }

    public partial interface ISECommandEvents_Event
    {
        event ISECommandEvents_ActivateEventHandler Activate;
        event ISECommandEvents_DeactivateEventHandler Deactivate;
        event ISECommandEvents_TerminateEventHandler Terminate;
        event ISECommandEvents_IdleEventHandler Idle;
        event ISECommandEvents_KeyDownEventHandler KeyDown;
        event ISECommandEvents_KeyPressEventHandler KeyPress;
        event ISECommandEvents_KeyUpEventHandler KeyUp;
    }

    public partial interface Command : DISECommand, ISECommandEvents_Event
    {
    }

    public partial interface ISECommandEx
    {
        void BeginUndoTransaction(string Name);
        void EndUndoTransaction();
    }

    public partial interface DISEMouse
    {
        int WindowTypes { get; set; }
        int LocateMode { get; set; }
        bool EnabledMove { get; set; }
        /// <summary>
        /// Solid Edge's own mouse also raises a MouseDrag event once dragging is enabled, but this
        /// stub declares no such event, so no handler can bind to a drag here.
        /// </summary>
        bool EnabledDrag { get; set; }
        void ClearLocateFilter();
        void AddToLocateFilter(int Filter);
    }

    public partial interface ISEMouseEvents_Event
    {
        event ISEMouseEvents_MouseEventHandler MouseDown;
        event ISEMouseEvents_MouseEventHandler MouseUp;
        event ISEMouseEvents_MouseEventHandler MouseMove;
        event ISEMouseEvents_MouseEventHandler MouseClick;
        event ISEMouseEvents_MouseEventHandler MouseDblClick;
    }

    public partial interface Mouse : DISEMouse, ISEMouseEvents_Event
    {
    }

    public partial interface ISEApplicationEvents_Event
    {
        event ISEApplicationEvents_CommandRunEventHandler BeforeCommandRun;
        event ISEApplicationEvents_CommandRunEventHandler AfterCommandRun;
    }
}
