// The host runner: the part of the suite's missing add-in that a host does, and no more. It loads
// one tool DLL as the add-in (and the License manager's SEAddinToolInfo) does - types
// VALRETIAToolInfo and VALRETIATool found by name, interface generation 2, 1 or 0 - initialises
// it with the SE stand-in, starts a command on an opened document and replays the user's actions
// given on the command line. It passes no licence check: it starts behind it.
//
// usage: HostRunner <tool dll | Tools folder> <document> [--cmd N] [--lang culture] [actions...] [--save out]
// actions (coordinates in sheet metres, as the document file holds them):
//   click:x,y  rclick:x,y  down:x,y  move:x,y      mouse picks (left, or right for rclick)
//   button:Name        click a button, menu item, tool strip or context menu item of an open form
//   rbutton:Name       right-click a control of an open form (mouse down and up, right button)
//   check:Name[=0|1]   check (or uncheck) a check box / radio button / checked item
//   text:Name=value    type text into a text box or combo box
//   select:Name=item   choose an item of a combo box or list box by its text
//   msgbox:Answer      the answer to the next message box (OK, Cancel, Yes, No; default OK/Yes);
//                      answers before the first other action are queued before the command starts
//   key:code           a key press sent to the command
//   idle               an idle cycle of the command
//   done               end the command
namespace HostRunner
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Forms;
    using T0 = VALRETIATool.VALRETIAToolInterfaces;
    using T1 = VALRETIATool.VALRETIAToolInterfaces1;
    using T2 = VALRETIATool.VALRETIAToolInterfaces2;

    public static partial class Program
    {
        private static readonly Queue<DialogResult> Answers = new Queue<DialogResult>();
        private static SEStandIn.Application _app;

        /// <summary>
        /// Extra user actions (verb, argument; true when handled). Other files of the runner add
        /// theirs in a static method named Register...Actions, which Main calls.
        /// </summary>
        private static readonly List<Func<string, string, bool>> ActionHandlers = new List<Func<string, string, bool>>();

        [STAThread]
        public static int Main(string[] args)
        {
            foreach (var m in typeof(Program).GetMethods(BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public)
                         .Where(m => m.Name.StartsWith("Register") && m.Name.EndsWith("Actions")))
                m.Invoke(null, null);
            try { return Run(args); }
            catch (Exception ex)
            {
                Console.WriteLine("ERROR: " + ex);
                return 2;
            }
        }

        private static int Run(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: HostRunner <tool dll | Tools folder> <document> [--cmd N] [--lang culture] [actions...] [--save out]");
                return 1;
            }
            string toolPath = args[0], docPath = args[1], save = null, lang = "en-US";
            int? cmd = null;
            var actions = new List<string>();
            for (int i = 2; i < args.Length; i++)
            {
                if (args[i] == "--cmd") cmd = int.Parse(args[++i]);
                else if (args[i] == "--save") save = args[++i];
                else if (args[i] == "--lang") lang = args[++i];
                else actions.Add(args[i]);
            }

            Application.EnableVisualStyles();
            var msgTimer = new Timer { Interval = 50 };
            msgTimer.Tick += (s, e) => AnswerMessageBoxes();
            msgTimer.Start();

            _app = new SEStandIn.Application { Log = Console.WriteLine };
            var doc = _app.Open(docPath);
            Console.WriteLine("DOCUMENT: " + doc.FullName + " (" + doc.Type + ")");

            string dll = Directory.Exists(toolPath) ? FindToolDll(toolPath) : Path.GetFullPath(toolPath);
            string toolDir = Path.GetDirectoryName(dll);
            string root = Path.GetFileName(toolDir).Equals("Tools", StringComparison.OrdinalIgnoreCase) ? Path.GetDirectoryName(toolDir) : toolDir;
            string globalPath = GlobalPreferencesPath(root, toolDir) ?? Path.Combine(root, "Preferences");
            Console.WriteLine("GLOBAL PREFERENCES: " + globalPath);

            // As a host does for its plug-ins: a reference that names another version of an assembly
            // in the tool's folder (e.g. the resource reader that the tool's forms name) binds to it.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string file = Path.Combine(toolDir, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            Assembly asm = Assembly.LoadFrom(dll);
            Type infoType = asm.GetExportedTypes().First(t => t.Name == "VALRETIAToolInfo");
            Type toolType = asm.GetExportedTypes().First(t => t.Name == "VALRETIATool");
            var info = (T0.IPBUToolInfo)Activator.CreateInstance(infoType);
            object tool = Activator.CreateInstance(toolType);
            info.SetLanguage(lang);
            Console.WriteLine("TOOL: " + info.GetToolShortName() + " - " + info.GetToolName() + " (index " + info.GetToolIndex() + ", SE " + info.GetToolSEVersion() + ")");

            object appObj = _app;
            bool ok;
            T1.IPBUTool t1 = tool as T1.IPBUTool;
            if (tool is T2.IPBUTool)
            {
                object addin = CreateAddIn();
                ok = ((T2.IPBUTool)tool).InitializeToolEx2(lang, ref addin, globalPath);
            }
            else if (t1 != null) ok = t1.InitializeToolEx(lang, ref appObj, globalPath);
            else ok = ((T0.IPBUTool)tool).InitializeTool(lang, ref appObj);
            Pump();
            Console.WriteLine("INITIALISED: " + ok);
            if (!ok || t1 == null) return 1;

            int count = t1.GetCommandCount();
            for (short c = 0; c < count; c++) Console.WriteLine("COMMAND " + c + ": " + t1.GetCommandText(c));
            var envCommands = t1.GetEnvironmentCommands(doc.EnvironmentCatid);
            Console.WriteLine("ENVIRONMENT " + doc.EnvironmentCatid + ": " + (envCommands == null ? "no commands" : string.Join(",", envCommands)));
            short index = (short)(cmd ?? (envCommands != null && envCommands.Count > 0 ? envCommands[0] : 0));
            object docObj = doc;
            while (actions.Count > 0 && actions[0].StartsWith("msgbox:")) { Console.WriteLine("ACTION " + actions[0]); Do(actions[0]); actions.RemoveAt(0); }
            Console.WriteLine("START COMMAND " + index);
            t1.StartCommand(index, ref docObj);
            Pump();

            foreach (string action in actions)
            {
                Console.WriteLine("ACTION " + action);
                Do(action);
                Pump();
            }

            foreach (var c in _app.Commands.Where(c => c.Running).ToList()) c.Done = true;
            Pump();
            Console.WriteLine("--- document " + doc.Name + " ---");
            Console.Write(doc.ToText());
            if (save != null)
            {
                doc.SaveAs(save);
                Console.WriteLine("SAVED: " + Path.GetFullPath(save));
            }
            t1.TerminateTool();
            return 0;
        }

        private static string FindToolDll(string folder)
        {
            foreach (string f in Directory.GetFiles(folder, "*.dll"))
            {
                try
                {
                    if (Assembly.LoadFrom(f).GetExportedTypes().Any(t => t.Name == "VALRETIAToolInfo")) return f;
                }
                catch (Exception) { }
            }
            throw new FileNotFoundException("No tool DLL in " + folder);
        }

        /// <summary>
        /// The global preferences folder, as the add-in takes it: from the License manager's tool list
        /// (SEAddinTools, made for the add-in), the folder set there, else its default Preferences;
        /// null without the License manager beside the runner.
        /// </summary>
        private static string GlobalPreferencesPath(string root, string toolDir)
        {
            string exe = Path.Combine(root, "Licensing.exe");
            if (!File.Exists(exe)) return null;
            Type t = Assembly.LoadFrom(exe).GetType("Licensing.SEAddinTools", true);
            object tools = Activator.CreateInstance(t, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { true }, null);
            t.GetProperty("ToolPath").SetValue(tools, toolDir, null);
            return (string)t.GetProperty("GlobalPreferencesPath").GetValue(tools, null);
        }

        /// <summary>The add-in object that a generation-2 tool is initialised with (SEStandIn.AddIn).</summary>
        private static object CreateAddIn()
        {
            Type t = typeof(SEStandIn.Application).Assembly.GetType("SEStandIn.AddIn", true);
            return Activator.CreateInstance(t, _app);
        }

        private static void Pump()
        {
            for (int i = 0; i < 5; i++) Application.DoEvents();
            _app.DoIdle();
            Application.DoEvents();
        }

        private static void Do(string action)
        {
            int colon = action.IndexOf(':');
            string verb = colon < 0 ? action : action.Substring(0, colon);
            string arg = colon < 0 ? "" : action.Substring(colon + 1);
            switch (verb)
            {
                case "click":
                case "rclick":
                case "down":
                case "move":
                    {
                        double[] xy = arg.Split(',').Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
                        var cmd = _app.Commands.LastOrDefault(c => c.Running);
                        if (cmd == null) { Console.WriteLine("  no running command"); return; }
                        object hit = cmd.StandInMouse.Pick(verb == "rclick" ? "click" : verb, (short)(verb == "rclick" ? 2 : 1), xy[0], xy[1]);
                        Console.WriteLine("  picked: " + (hit == null ? "nothing" : ((SEStandIn.Element)Unwrap(hit)).Name));
                        return;
                    }
                case "button": Control(arg, c => Click(c)); return;
                case "rbutton": Control(arg, c => RightClick((Control)c)); return;
                case "check":
                    {
                        string[] p = arg.Split('=');
                        bool on = p.Length < 2 || p[1] == "1" || p[1].Equals("true", StringComparison.OrdinalIgnoreCase);
                        Control(p[0], c =>
                        {
                            if (c is CheckBox) ((CheckBox)c).Checked = on;
                            else if (c is RadioButton) ((RadioButton)c).Checked = on;
                            else if (c is ToolStripButton) { if (((ToolStripButton)c).Checked != on) ((ToolStripButton)c).PerformClick(); }
                            else if (c is ToolStripMenuItem) { if (((ToolStripMenuItem)c).Checked != on) ((ToolStripMenuItem)c).PerformClick(); }
                            else throw new InvalidOperationException(p[0] + " cannot be checked");
                        });
                        return;
                    }
                case "text":
                    {
                        int eq = arg.IndexOf('=');
                        Control(arg.Substring(0, eq), c =>
                        {
                            var ctl = c as Control;
                            if (ctl != null) { ctl.Focus(); ctl.Text = arg.Substring(eq + 1); }
                            else ((ToolStripItem)c).Text = arg.Substring(eq + 1);
                        });
                        return;
                    }
                case "select":
                    {
                        int eq = arg.IndexOf('=');
                        string item = arg.Substring(eq + 1);
                        Control(arg.Substring(0, eq), c =>
                        {
                            if (c is ComboBox) ((ComboBox)c).SelectedIndex = ((ComboBox)c).FindStringExact(item);
                            else if (c is ListBox) ((ListBox)c).SelectedIndex = ((ListBox)c).FindStringExact(item);
                            else if (c is ToolStripComboBox) ((ToolStripComboBox)c).SelectedIndex = ((ToolStripComboBox)c).FindStringExact(item);
                            else throw new InvalidOperationException(arg + " is no list");
                        });
                        return;
                    }
                case "msgbox": Answers.Enqueue((DialogResult)Enum.Parse(typeof(DialogResult), arg, true)); return;
                case "key":
                    foreach (var c in _app.Commands.Where(c => c.Running).ToList()) c.RaiseKeyPress(short.Parse(arg));
                    return;
                case "idle": _app.DoIdle(); return;
                case "done":
                    foreach (var c in _app.Commands.Where(c => c.Running).ToList()) c.Done = true;
                    return;
            }
            if (!ActionHandlers.Any(h => h(verb, arg))) throw new ArgumentException("Unknown action: " + action);
        }

        /// <summary>The element behind a picked object (a reference hands over the element it refers to).</summary>
        private static object Unwrap(object picked)
        {
            var p = picked.GetType().GetProperty("Object");
            return picked is SEStandIn.Element || p == null ? picked : p.GetValue(picked, null);
        }

        private static void Click(object c)
        {
            if (c is Button) ((Button)c).PerformClick();
            else if (c is ToolStripItem) ((ToolStripItem)c).PerformClick();
            else if (c is RadioButton) ((RadioButton)c).Checked = true;
            else if (c is CheckBox) ((CheckBox)c).Checked = !((CheckBox)c).Checked;
            else throw new InvalidOperationException(c + " cannot be clicked");
        }

        private static void RightClick(Control c)
        {
            var args = new MouseEventArgs(MouseButtons.Right, 1, c.Width / 2, c.Height / 2, 0);
            foreach (string m in new[] { "OnMouseDown", "OnMouseUp" })
                typeof(Control).GetMethod(m, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { args });
        }

        /// <summary>Finds a control or tool strip item by name on the open forms and acts on it.</summary>
        private static void Control(string name, Action<object> act)
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                object found = Find(f, name);
                if (found != null) { act(found); return; }
            }
            throw new InvalidOperationException("No control named " + name + " on the open forms");
        }

        private static object Find(Control parent, string name)
        {
            if (parent.Name == name) return parent;
            var strip = parent as ToolStrip;
            if (strip != null)
                foreach (ToolStripItem item in strip.Items)
                {
                    var hit = FindItem(item, name);
                    if (hit != null) return hit;
                }
            if (parent.ContextMenuStrip != null)
            {
                var hit = Find(parent.ContextMenuStrip, name);
                if (hit != null) return hit;
            }
            foreach (Control c in parent.Controls)
            {
                var hit = Find(c, name);
                if (hit != null) return hit;
            }
            return null;
        }

        private static ToolStripItem FindItem(ToolStripItem item, string name)
        {
            if (item.Name == name) return item;
            var drop = item as ToolStripDropDownItem;
            if (drop != null)
                foreach (ToolStripItem sub in drop.DropDownItems)
                {
                    var hit = FindItem(sub, name);
                    if (hit != null) return hit;
                }
            return null;
        }

        /// <summary>Prints each open message box with its text and answers it, so that nothing blocks.</summary>
        private static void AnswerMessageBoxes()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (f.GetType().Name != "MessageBoxForm" || !f.Visible) continue;
                var textField = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                var buttonsField = f.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic | BindingFlags.Instance);
                Console.WriteLine("MSGBOX [" + f.Text + "]: " + (textField == null ? "" : textField.GetValue(f)));
                var buttons = buttonsField == null ? MessageBoxButtons.OK : (MessageBoxButtons)buttonsField.GetValue(f);
                DialogResult answer = Answers.Count > 0 ? Answers.Dequeue()
                    : (buttons == MessageBoxButtons.YesNo || buttons == MessageBoxButtons.YesNoCancel ? DialogResult.Yes : DialogResult.OK);
                Console.WriteLine("  answered: " + answer);
                f.DialogResult = answer;
            }
        }
    }
}
