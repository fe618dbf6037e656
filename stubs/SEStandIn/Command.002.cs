// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A command's run as the application reports it: BeforeCommandRun(command id) comes before the
// command's Activate handlers when it starts, AfterCommandRun(command id) after its Terminate
// handlers when it ends. The two are put at the head of Activate and the tail of Terminate when a
// tool attaches its first handler through the command's interface (before it starts it).
namespace SEStandIn
{
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Command
    {
        private bool _runEventsAttached;
        private bool _inRun;

        event FW.ISECommandEvents_ActivateEventHandler FW.ISECommandEvents_Event.Activate
        {
            add { AttachRunEvents(); Activate += value; }
            remove { Activate -= value; }
        }

        event FW.ISECommandEvents_TerminateEventHandler FW.ISECommandEvents_Event.Terminate
        {
            add { AttachRunEvents(); Terminate -= RunEnded; Terminate += value; Terminate += RunEnded; }
            remove { Terminate -= value; }
        }

        private void AttachRunEvents()
        {
            if (_runEventsAttached) return;
            _runEventsAttached = true;
            Activate += RunStarting;
            Terminate += RunEnded;
        }

        private void RunStarting()
        {
            if (_inRun) return;
            _inRun = true;
            _app.Events.RaiseBeforeCommandRun(CommandID);
        }

        private void RunEnded()
        {
            if (!_inRun) return;
            _inRun = false;
            _app.Events.RaiseAfterCommandRun(CommandID);
        }
    }
}
