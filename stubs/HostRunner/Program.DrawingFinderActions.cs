// Part of the host runner (stubs/HostRunner): the user's actions on Drawing Finder's (002) form
// "ModelsAndDrafts", done through the form's own controls as a user would, each followed by the
// rows the list then shows:
//   rows                  print the rows of the list (checked mark, columns; "drawing older than
//                         model" where the drawing cells are marked)
//   row:Text[=0|1]        check (or uncheck) the rows that show Text in a column (e.g. a file name)
//   open                  the Open button: the checked rows' drawings open when the command ends;
//                         prints the documents then open in the stand-in
//   showmarked            the "Show marked" button; prints the visibility of the assembly's components
//   filter:Type           the filter drop-down's item of that type (when the form offers it)
//   depth:1|2|3|all       the levels combo, then Reread
//   reread                the Reread button
//   documents             print the documents open in the stand-in
namespace HostRunner
{
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;
    using FA = SolidEdgeAssembly_VALRETIA;

    public static partial class Program
    {
        private static void Register002Actions()
        {
            ActionHandlers.Add(DftMgrAction);
        }

        private static bool DftMgrAction(string verb, string arg)
        {
            switch (verb)
            {
                case "rows": break;
                case "row":
                    {
                        string[] p = arg.Split('=');
                        bool on = p.Length < 2 || p[1] == "1";
                        int n = 0;
                        foreach (ListViewItem item in DftMgrList().Items)
                        {
                            if (!item.SubItems.Cast<ListViewItem.ListViewSubItem>().Any(s => string.Equals(s.Text, p[0], StringComparison.OrdinalIgnoreCase))) continue;
                            item.Checked = on;
                            n++;
                        }
                        Console.WriteLine("  " + (on ? "checked " : "unchecked ") + n + " row(s)");
                        break;
                    }
                case "open":
                    DftMgrClick("TSBOpenDraft");
                    Pump();
                    PrintDocuments();
                    return true;
                case "showmarked":
                    DftMgrClick("TSBShowMarked");
                    Pump();
                    PrintVisibility();
                    break;
                case "filter":
                    {
                        var split = (ToolStripSplitButton)DftMgrItem("TSBFilter");
                        var item = split.DropDownItems.Cast<ToolStripItem>().FirstOrDefault(i => i.Tag != null && i.Text == arg);
                        if (item == null)
                            Console.WriteLine("  the filter offers no type " + arg + " (" + (split.Enabled ? "types: " + string.Join(", ", split.DropDownItems.Cast<ToolStripItem>().Where(i => i.Tag != null).Select(i => i.Text)) : "filter disabled: one type only") + ")");
                        else item.PerformClick();
                        break;
                    }
                case "depth":
                    {
                        var combo = (ToolStripComboBox)DftMgrItem("TSComboLevels");
                        int index = arg == "all" ? 3 : int.Parse(arg) - 1;
                        combo.SelectedIndex = index;
                        DftMgrClick("TSBReread");
                        break;
                    }
                case "reread": DftMgrClick("TSBReread"); break;
                case "documents": PrintDocuments(); return true;
                default: return false;
            }
            Pump();
            PrintDftMgrRows();
            return true;
        }

        private static Form DftMgrForm()
        {
            var f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.GetType().Name == "ModelsAndDrafts" && x.Visible);
            if (f == null) throw new InvalidOperationException("The Drawing Finder form is not open");
            return f;
        }

        private static ListView DftMgrList() { return (ListView)Find(DftMgrForm(), "ObjectListView1"); }

        private static ToolStripItem DftMgrItem(string name) { return (ToolStripItem)Find(DftMgrForm(), name); }

        private static void DftMgrClick(string name)
        {
            var item = DftMgrItem(name);
            if (!item.Enabled) Console.WriteLine("  " + name + " is disabled");
            else item.PerformClick();
        }

        /// <summary>The rows the list shows: [x] for a checked row, then the column texts (the icon column left out).</summary>
        private static void PrintDftMgrRows()
        {
            var form = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.GetType().Name == "ModelsAndDrafts" && x.Visible);
            if (form == null) { Console.WriteLine("ROWS: the form is closed"); return; }
            var list = (ListView)Find(form, "ObjectListView1");
            Console.WriteLine("ROWS (" + list.Items.Count + "): " + string.Join(" | ", list.Columns.Cast<ColumnHeader>().Where(c => c.Index != 1).Select(c => c.Text)));
            foreach (ListViewItem item in list.Items)
            {
                var cells = item.SubItems.Cast<ListViewItem.ListViewSubItem>().ToList();
                bool older = !item.UseItemStyleForSubItems && cells.Any(s => s.BackColor == Color.LightCoral);
                Console.WriteLine("  [" + (item.Checked ? "x" : " ") + "] " + string.Join(" | ", cells.Where((s, i) => i != 1).Select(s => s.Text))
                    + (older ? "   (drawing older than model)" : ""));
            }
        }

        private static void PrintDocuments()
        {
            var docs = _app.Documents as System.Collections.IEnumerable;
            Console.WriteLine("OPEN DOCUMENTS:");
            foreach (SEStandIn.Document d in docs) Console.WriteLine("  " + d.FullName + (d == _app.Active ? " (active)" : ""));
        }

        /// <summary>The visibility of each component of the active assembly, sub-assemblies' components indented.</summary>
        private static void PrintVisibility()
        {
            var asm = _app.Active as FA.AssemblyDocument;
            if (asm == null) return;
            Console.WriteLine("VISIBILITY:");
            foreach (FA.Occurrence o in asm.Occurrences)
            {
                Console.WriteLine("  " + (o.Visible ? "shown  " : "hidden ") + o.Name);
                PrintSubVisibility(o.SubOccurrences, "    ");
            }
        }

        private static void PrintSubVisibility(FA.SubOccurrences subs, string indent)
        {
            if (subs == null) return;
            foreach (FA.SubOccurrence s in subs)
            {
                Console.WriteLine(indent + (s.Visible ? "shown  " : "hidden ") + s.Name);
                PrintSubVisibility(s.SubOccurrences, indent + "  ");
            }
        }
    }
}
