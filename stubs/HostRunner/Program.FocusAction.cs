// Host runner action for Welding Beads 2D (013): focus:Name moves the keyboard focus to a control
// of the open form, as a user's Tab or click does, so the control left before checks its input
// (the bead size is taken when its text box is left).
namespace HostRunner
{
    using System;
    using WF = System.Windows.Forms;

    public static partial class Program
    {
        private static void Register013Actions()
        {
            ActionHandlers.Add((verb, arg) =>
            {
                if (verb != "focus") return false;
                Control(arg, c =>
                {
                    var ctl = c as WF.Control;
                    if (ctl == null) throw new InvalidOperationException(arg + " cannot take the focus");
                    ctl.Focus();
                });
                return true;
            });
        }
    }
}
