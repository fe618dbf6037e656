// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The add-in object Solid Edge hands a connected add-in (AddIn, ISEAddIn, ISEAddInEx, ISEAddInEx2):
// the host runner creates it with the application and passes it to a generation-2 tool
// (InitializeToolEx2), which takes the application from it. What an add-in registers (commands,
// command bar buttons) is accepted and not kept: nothing reads it.
namespace SEStandIn
{
    using System;
    using FW = SolidEdgeFramework_VALRETIA;

    public class AddIn : FW.ISEAddInEx2
    {
        private readonly SEStandIn.Application _app;

        public AddIn(SEStandIn.Application application)
        {
            _app = application;
            Connect = true;
            Visible = true;
            Description = "";
        }

        public bool Visible { get; set; }
        public bool Connect { get; set; }
        public string GUID { get { return "{" + typeof(AddIn).GUID.ToString().ToUpperInvariant() + "}"; } }
        public object AddInEvents { get { return null; } }
        public string Description { get; set; }
        public int GuiVersion { get; set; }
        public object Object { get; set; }
        public string ProgID { get { return typeof(AddIn).FullName; } }
        public object Application { get { return _app; } }

        public int AddCommand(string EnvironmentCatID, string CommandName, int CommandID)
        {
            return CommandID;
        }

        public void SetAddInInfo(int InstanceHandle, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium, int IDColorBitmapLarge,
            int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands, ref Array CommandNames, ref Array CommandIDs)
        {
        }

        public FW.CommandBarButton AddCommandBarButton(string EnvironmentCatID, string CommandBarName, int CommandID)
        {
            return new CommandBarButton();
        }
    }

    /// <summary>A button of a command bar that starts an add-in's command.</summary>
    public class CommandBarButton : FW.CommandBarButton
    {
    }
}
