using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.CSharp;
using Sage.AOF;
using Sage.Windows.Forms.AOF;
using Sage.Windows.Forms.AOF.Design;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools.XPMenus;

namespace GridDesign
{
    /// <summary>
    /// Loads the designed form from its code, as Visual Studio's loader does from the form's code
    /// file: the first load reads an empty form class (GridDesign.DesignForm); a flush writes the
    /// form's code (kept here as CodeDom), and a reload reads it back. Types are looked up in the
    /// assemblies this program has loaded.
    /// </summary>
    class FormLoader : CodeDomDesignerLoader, ITypeResolutionService
    {
        readonly CSharpCodeProvider csharp = new CSharpCodeProvider();
        CodeCompileUnit code = new CodeCompileUnit();

        public FormLoader()
        {
            CodeTypeDeclaration form = new CodeTypeDeclaration("DesignForm");
            form.BaseTypes.Add(typeof(Form));
            form.Members.Add(new CodeMemberMethod { Name = "InitializeComponent" });
            code.Namespaces.Add(new CodeNamespace("GridDesign") { Types = { form } });
        }

        protected override CodeDomProvider CodeDomProvider => csharp;
        protected override ITypeResolutionService TypeResolutionService => this;
        protected override CodeCompileUnit Parse() => code;
        protected override void Write(CodeCompileUnit unit) => code = unit;

        // The form's code in C#, after writing the surface's changes to it.
        public string Code()
        {
            Flush();
            StringWriter text = new StringWriter();
            csharp.GenerateCodeFromNamespace(code.Namespaces[0], text, new CodeGeneratorOptions { BracingStyle = "C" });
            return text.ToString();
        }

        public Type GetType(string name, bool throwOnError, bool ignoreCase)
        {
            Type type = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(name, false, ignoreCase)).FirstOrDefault(t => t != null);
            return type ?? Type.GetType(name, throwOnError, ignoreCase);
        }

        public Type GetType(string name, bool throwOnError) => GetType(name, throwOnError, false);
        public Type GetType(string name) => GetType(name, false, false);
        public Assembly GetAssembly(AssemblyName name, bool throwOnError) => Assembly.Load(name);
        public Assembly GetAssembly(AssemblyName name) => Assembly.Load(name);
        public string GetPathOfAssembly(AssemblyName name) => Assembly.Load(name).Location;
        public void ReferenceAssembly(AssemblyName name) { }
    }

    /// <summary>
    /// Writes and reads an ImageList as a plain component, without its images: Mono's own
    /// ImageList serializer is not implemented, and the images would go to the form's resources,
    /// which this host does not keep.
    /// </summary>
    class ImageListSerializer : CodeDomSerializer
    {
        CodeDomSerializer Component(IDesignerSerializationManager manager) => (CodeDomSerializer)manager.GetSerializer(typeof(Component), typeof(CodeDomSerializer));
        public override object Serialize(IDesignerSerializationManager manager, object value) => Component(manager).Serialize(manager, value);
        public override object Deserialize(IDesignerSerializationManager manager, object codeObject) => Component(manager).Deserialize(manager, codeObject);
    }

    /// <summary>
    /// The designer host's window: Mono's DesignSurface showing the designed form, loaded by a
    /// FormLoader, and a button for each verb of the designers on it. On the form, as a developer
    /// drops them from the toolbox: a GridDataBoundGrid with its columns, a WorkingSet, grid
    /// agents, a BarManager, a GridAgentOrganizer, a GridBinder and a ControlBinder. A verb runs
    /// its designer's own dialogs; after each, the window prints the components on the surface
    /// and the form's code. An exception a designer lets out is shown in a message box, as a
    /// designer host does.
    /// </summary>
    class DesignWindow : Form
    {
        readonly DesignSurface surface = new DesignSurface();
        readonly FormLoader loader = new FormLoader();
        internal readonly FlowLayoutPanel verbs = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
        internal bool Busy;

        IDesignerHost Host => (IDesignerHost)surface.GetService(typeof(IDesignerHost));

        public DesignWindow()
        {
            Text = "Grid design";
            ClientSize = new Size(760, 440);
            StartPosition = FormStartPosition.Manual;
            Location = new Point(10, 10);
            TypeDescriptor.AddAttributes(typeof(ImageList), new DesignerSerializerAttribute(typeof(ImageListSerializer), typeof(CodeDomSerializer)));
            surface.BeginLoad(loader);
            Drop();
            ShowSurface();
            Controls.Add(verbs);
            Application.ThreadException += (sender, e) => Report(e.Exception);
        }

        internal void Report(Exception e)
        {
            Console.WriteLine("  the designer failed: {0}: {1}", e.GetType().Name, e.Message);
            MessageBox.Show(this, e.Message, e.GetType().Name);
        }

        void Drop()
        {
            IDesignerHost host = Host;
            Form form = (Form)host.RootComponent;
            form.Text = "Items";
            form.ClientSize = new Size(480, 240);
            GridDataBoundGrid grid = (GridDataBoundGrid)host.CreateComponent(typeof(GridDataBoundGrid), "gridDataBoundGrid1");
            grid.Bounds = new Rectangle(8, 8, 460, 220);
            form.Controls.Add(grid);
            foreach (string column in new[] { "Id", "Name", "City", "Price" })
            {
                GridBoundColumn bound = (GridBoundColumn)host.CreateComponent(typeof(GridBoundColumn), "gridBoundColumn" + column);
                bound.MappingName = bound.HeaderText = column;
                grid.GridBoundColumns.Add(bound);
            }
            host.CreateComponent(typeof(WorkingSet), "workingSet1");
            host.CreateComponent(typeof(GridFacilitiesAgent), "gridFacilitiesAgent1");
            host.CreateComponent(typeof(GridCutCopyPasteAgent), "gridCutCopyPasteAgent1");
            host.CreateComponent(typeof(GridUndoAgent), "gridUndoAgent1");
            host.CreateComponent(typeof(BarManager), "barManager1");
            host.CreateComponent(typeof(GridAgentOrganizer), "gridAgentOrganizer1");
            host.CreateComponent(typeof(GridBinder), "gridBinder1");
            host.CreateComponent(typeof(ControlBinder), "controlBinder1");
        }

        // Shows the surface's view and a button for each designer verb (anew after each verb: a
        // reload makes new components and designers).
        void ShowSurface()
        {
            Controls.OfType<Control>().Where(c => c != verbs).ToList().ForEach(Controls.Remove);
            Control view = (Control)surface.View;
            view.Dock = DockStyle.Fill;
            Controls.Add(view);
            view.BringToFront();
            verbs.Controls.Clear();
            foreach (IComponent component in Host.Container.Components)
            {
                foreach (DesignerVerb verb in Host.GetDesigner(component).Verbs)
                {
                    DesignerVerb run = verb;
                    Button button = new Button { Text = component.Site.Name + ": " + verb.Text, AutoSize = true };
                    button.Click += delegate { Run(run, button.Text); };
                    verbs.Controls.Add(button);
                }
            }
        }

        void Run(DesignerVerb verb, string text)
        {
            Busy = true;
            try
            {
                Console.WriteLine("> " + text);
                verb.Invoke();
                ShowSurface();
                Print();
            }
            finally
            {
                Busy = false;
            }
        }

        internal void Print()
        {
            Console.WriteLine("Components on the surface:");
            foreach (IComponent component in Host.Container.Components)
                Console.WriteLine("  {0} ({1})", component.Site.Name, component.GetType().Name);
            Console.WriteLine("The form's code:");
            Console.WriteLine(loader.Code());
        }
    }

    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            DesignWindow window = new DesignWindow();
            window.Shown += delegate { window.Print(); };
            if (args.Contains("--demo"))
                Demo(window);
            Application.Run(window);
        }

        // A move answers the top dialog when it is of the move's type.
        static KeyValuePair<Type, Action<Form>> On<T>(Action<T> move) where T : Form
        {
            return new KeyValuePair<Type, Action<Form>>(typeof(T), form => move((T)form));
        }

        // A message box: its text is printed and it is closed.
        static readonly KeyValuePair<Type, Action<Form>> Message = new KeyValuePair<Type, Action<Form>>(typeof(MessageBox), form =>
        {
            // Mono's message box draws its text, kept in msgbox_text.
            Console.WriteLine("  message box: " + form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
            form.Close();
        });

        static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true)[0];
        static void Click(Form form, string button) => Find<Button>(form, button).PerformClick();
        static void Choose(Form form, string combo, string text) => Find<ComboBox>(form, combo).SelectedItem = text;

        // Clicks each verb's button in turn and answers its dialogs as a developer would, then closes.
        static void Demo(DesignWindow window)
        {
            string column = null;
            var check = On<ColumnSelector>(selector =>
            {
                CheckedListBox list = Find<CheckedListBox>(selector, "ColumnList");
                list.SetItemChecked(list.Items.IndexOf(column), true);
                Click(selector, "OkButton");
            });
            var steps = new Queue<KeyValuePair<string, KeyValuePair<Type, Action<Form>>[]>>();
            steps.Enqueue(Step("gridAgentOrganizer1: Configure Grid...",
                On<AgentOrganizerForm>(f =>
                {
                    Choose(f, "GridCombo", "gridDataBoundGrid1");
                    Choose(f, "WorkingSetCombo", "workingSet1");
                    Find<TextBox>(f, "BucketName").Text = "ItemsGrid";
                    column = "Id";
                    Click(f, "ControlColumnsButton");
                }),
                check,
                On<AgentOrganizerForm>(f => { column = "Name"; Click(f, "RequiredColumns"); }),
                check,
                On<AgentOrganizerForm>(f => { Click(f, "CheckAllButton"); Click(f, "OK_Button"); })));
            steps.Enqueue(Step("gridAgentOrganizer1: Scan Agents For Commands...",
                On<MenuExtractor>(f => { Choose(f, "MenuManagers", "barManager1"); Find<ComboBox>(f, "Categories").Text = "Edit"; Click(f, "OK_Button"); })));
            steps.Enqueue(Step("gridFacilitiesAgent1: Add Grid Help...",
                On<AddGridHelpDialog>(f => { Find<TextBox>(f, "GridHelpName").Text = "itemsHelp"; Click(f, "OK_Button"); })));
            steps.Enqueue(Step("gridAgentOrganizer1: Refresh Agent List..."));
            steps.Enqueue(Step("gridBinder1: Configure Grid...",
                On<BinderForm>(f => { Choose(f, "GridCombo", "gridDataBoundGrid1"); Choose(f, "DatabaseProviderList", "OleDB Provider"); }),
                On<FileBasedDialog>(f => { f.DbProvider = "Microsoft.Jet.OLEDB.4.0"; f.DatabaseLocation = "/tmp/items.mdb"; Click(f, "OKButton"); }),
                Message,
                On<FileBasedDialog>(f => Click(f, "CancelDialogButton")),
                On<BinderForm>(f => Choose(f, "DatabaseProviderList", "Solvinor Pervasive Accessor")),
                Message,
                On<BinderForm>(f => Click(f, "CancelDialogButton"))));
            steps.Enqueue(Step("controlBinder1: Generate Controls...",
                On<BinderForm>(f => Choose(f, "DatabaseProviderList", "Solvinor Pervasive Accessor")),
                Message,
                On<BinderForm>(f => Click(f, "CancelDialogButton"))));

            var moves = new Queue<KeyValuePair<Type, Action<Form>>>();
            Timer timer = new Timer { Interval = 500 };
            timer.Tick += delegate
            {
                Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && (f.Modal || f == window));
                if (moves.Count > 0)
                {
                    Type type = moves.Peek().Key;
                    if (top != null && (type.IsInstanceOfType(top) || type == typeof(MessageBox) && top.GetType().Name == "MessageBoxForm"))
                    {
                        Action<Form> move = moves.Dequeue().Value;
                        Later(window, () => move(top));
                    }
                }
                else if (top == window && !window.Busy)
                {
                    if (steps.Count == 0)
                    {
                        timer.Stop();
                        window.Close();
                        return;
                    }
                    var step = steps.Dequeue();
                    foreach (var move in step.Value)
                        moves.Enqueue(move);
                    window.Busy = true;
                    Later(window, window.verbs.Controls.OfType<Button>().First(b => b.Text == step.Key).PerformClick);
                }
            };
            window.Shown += delegate { timer.Start(); };
        }

        // Runs the action on the message loop, out of the demo's timer; what it throws goes to the
        // host's handler, as what a user's click throws does.
        static void Later(DesignWindow window, Action action)
        {
            Timer once = new Timer { Interval = 1 };
            once.Tick += delegate
            {
                once.Dispose();
                try
                {
                    action();
                }
                catch (Exception e)
                {
                    window.Report(e);
                }
            };
            once.Start();
        }

        static KeyValuePair<string, KeyValuePair<Type, Action<Form>>[]> Step(string verb, params KeyValuePair<Type, Action<Form>>[] moves)
        {
            return new KeyValuePair<string, KeyValuePair<Type, Action<Form>>[]>(verb, moves);
        }
    }
}
