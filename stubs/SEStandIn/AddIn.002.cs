// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The add-in object Solid Edge hands a connected add-in (AddIn, ISEAddIn, ISEAddInEx, ISEAddInEx2):
// the host runner creates it with the application and passes it to a generation-2 tool
// (InitializeToolEx2), which takes the application from it. It keeps what the add-in registers
// (commands per environment, command bar buttons) in memory.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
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

        /// <summary>A command the add-in added to an environment.</summary>
        public class AddInCommand
        {
            public string EnvironmentCatID { get; set; }
            public string Name { get; set; }
            public int CommandID { get; set; }
        }

        public List<AddInCommand> Commands { get; } = new List<AddInCommand>();
        public List<CommandBarButton> Buttons { get; } = new List<CommandBarButton>();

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
            Commands.Add(new AddInCommand { EnvironmentCatID = EnvironmentCatID, Name = CommandName, CommandID = CommandID });
            return CommandID;
        }

        public void SetAddInInfo(int InstanceHandle, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium, int IDColorBitmapLarge,
            int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands, ref Array CommandNames, ref Array CommandIDs)
        {
            for (int i = 0; i < NumberOfCommands && i < CommandNames.Length; i++)
            {
                int id = i < CommandIDs.Length ? Convert.ToInt32(CommandIDs.GetValue(CommandIDs.GetLowerBound(0) + i)) : i;
                AddCommand(EnvironmentCatID, Convert.ToString(CommandNames.GetValue(CommandNames.GetLowerBound(0) + i)), id);
            }
        }

        public FW.CommandBarButton AddCommandBarButton(string EnvironmentCatID, string CommandBarName, int CommandID)
        {
            var b = new CommandBarButton { EnvironmentCatID = EnvironmentCatID, CommandBarName = CommandBarName, CommandID = CommandID };
            Buttons.Add(b);
            return b;
        }
    }

    /// <summary>A button of a command bar that starts an add-in's command.</summary>
    public class CommandBarButton : FW.CommandBarButton
    {
        public string EnvironmentCatID { get; set; }
        public string CommandBarName { get; set; }
        public int CommandID { get; set; }
    }
}
