/*
 * Debug dialog that shows a FileSet as a tree and, for the selected tree node, lists that
 * file-system node's attributes in a grid. Dump builds the viewer and shows it modally. The
 * constructor lays out the controls and fills the tree by walking the set with a FillTreeVisitor.
 * Every tree node added for a file-system node keeps that node in Tag, and the selection handler
 * reads it to refresh the grid.
 */
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Sage.Data.File {
   public class FileSetViewer : System.Windows.Forms.Form
   {
      private System.Windows.Forms.TreeView treeView;
      private System.Windows.Forms.DataGrid dataGrid;
      private System.Windows.Forms.Splitter splitter;
      private System.ComponentModel.Container components = null;

      public static void Dump(FileSet files)
      {
         FileSetViewer viewer = new FileSetViewer("Dump FileSet", files);
         viewer.ShowDialog();
      }

      public FileSetViewer(string desc, FileSet files)
      {
         //
         // Required for Windows Form Designer support
         //
         InitializeComponent();

         AddFileSet(desc, files);  // Add our FileSet
      }

      /// <summary>
      /// Clean up any resources being used.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && components != null) 
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code
      /// <summary>
      /// Required method for Designer support - do not modify
      /// the contents of this method with the code editor.
      /// </summary>
      private void InitializeComponent()
      {
         this.treeView = new System.Windows.Forms.TreeView();
         this.dataGrid = new System.Windows.Forms.DataGrid();
         this.splitter = new System.Windows.Forms.Splitter();
         ((System.ComponentModel.ISupportInitialize)(this.dataGrid)).BeginInit();
         this.SuspendLayout();
         // 
         // treeView
         // 
         this.treeView.Dock = System.Windows.Forms.DockStyle.Top;
         this.treeView.ImageIndex = -1;
         this.treeView.Location = new System.Drawing.Point(0, 0);
         this.treeView.Name = "treeView";
         this.treeView.SelectedImageIndex = -1;
         this.treeView.Size = new System.Drawing.Size(544, 296);
         this.treeView.TabIndex = 0;
         this.treeView.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView_AfterSelect);
         // 
         // dataGrid
         // 
         this.dataGrid.DataMember = "";
         this.dataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
         this.dataGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText;
         this.dataGrid.Location = new System.Drawing.Point(0, 296);
         this.dataGrid.Name = "dataGrid";
         this.dataGrid.Size = new System.Drawing.Size(544, 294);
         this.dataGrid.TabIndex = 1;
         // 
         // splitter
         // 
         this.splitter.Dock = System.Windows.Forms.DockStyle.Top;
         this.splitter.Location = new System.Drawing.Point(0, 296);
         this.splitter.Name = "splitter";
         this.splitter.Size = new System.Drawing.Size(544, 6);
         this.splitter.TabIndex = 2;
         this.splitter.TabStop = false;
         // 
         // FileSetViewer
         // 
         this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
         this.ClientSize = new System.Drawing.Size(544, 590);
         this.Controls.Add(this.splitter);
         this.Controls.Add(this.dataGrid);
         this.Controls.Add(this.treeView);
         this.Name = "FileSetViewer";
         this.Text = "FileSetViewer";
         ((System.ComponentModel.ISupportInitialize)(this.dataGrid)).EndInit();
         this.ResumeLayout(false);

      }
      #endregion
      #region Build Tree
      //-----------------------------------------------------------------------

      class FillTreeVisitor : IFileTreeVisitor {
         /// <summary>
         /// _current is the tree node that new children go under. It moves down on each directory
         /// or data-file begin and back up to Parent on the matching end.
         /// </summary>
         public FillTreeVisitor(TreeNodeCollection nodes) {
            _root    = nodes;
            _current = null;
         }

         static private string NodeToString(IFileSystemNode node) {
            return string.Format("NAME: {0}", node.Name.FullName);
         }

         public bool VisitVolume_Begin(FileContext context) {
            string s = string.Format("{0} -- {1}", 
                                               context.Volume.ID, 
                                               NodeToString(context.Volume));

            // Each volume starts a new top-level branch under _root. Virtual nodes are drawn dark
            // gray; real volumes and directories are blue, real data files green and plain files
            // orchid.
            _current     = _root.Add(s);
            _current.Tag = context.Node;
            
            if (context.Volume.FlagAttribute("VIRTUAL")) {
               _current.ForeColor = Color.DarkGray;
            }
            else {
               _current.ForeColor = Color.Blue;
            }

            return true;
         }

         public void VisitVolume_End(FileContext context) {
            // Reset after a volume so the next volume starts again at _root.
            _current = null;
         }

         public bool VisitDirectory_Begin(FileContext context) {
            string s = string.Format("{0} -- {1}", 
                                               context.Directory.ID, 
                                               NodeToString(context.Directory));

            _current     = _current.Nodes.Add(s);
            _current.Tag = context.Node;
            
            if (context.Directory.FlagAttribute("VIRTUAL")) {
               _current.ForeColor = Color.DarkGray;
            }
            else {
               _current.ForeColor = Color.Blue;
            }

            return true;
         }

         public void VisitDirectory_End(FileContext context) {
            _current = _current.Parent;
         }
            
         public bool VisitDataFile_Begin(FileContext context) {
            string s = string.Format("{0} -- {1}", 
                                               context.DataFile.ID, 
                                               NodeToString(context.DataFile));

            _current     = _current.Nodes.Add(s);
            _current.Tag = context.Node;

            if (context.DataFile.FlagAttribute("VIRTUAL")) {
               _current.ForeColor = Color.DarkGray;
            }
            else {
               _current.ForeColor = Color.Green;
            }

            return true;
         }

         public void VisitDataFile_End(FileContext context) {
            _current = _current.Parent;
         }

         public void VisitFile(FileContext context) {
            string s = string.Format("{0} -- {1}", 
                                               context.File.ID, 
                                               NodeToString(context.File));

            // Files are leaves, so _current does not move.
            TreeNode node = _current.Nodes.Add(s);

            node.Tag       = context.Node;
            node.ForeColor = Color.Orchid;
         }

         private TreeNodeCollection _root;
         private TreeNode           _current;
      }

      //-----------------------------------------------------------------------

      public void AddFileSet(string desc, FileSet files) {
         // Adds a brown header node showing desc and the set's LastWalkTime, then fills its
         // children from a full walk of the set.
         string          s    = string.Format("{0} [FileSet: LastWalkTime = {1}]", desc, files.LastWalkTime);
         TreeNode        node = treeView.Nodes.Add(s);

         node.ForeColor = Color.Brown;

         files.Walk(new FillTreeVisitor(node.Nodes));
      }

      #endregion Build Tree
      #region Event Handlers 
      //-----------------------------------------------------------------------

      private void treeView_AfterSelect(
         object sender, 
         System.Windows.Forms.TreeViewEventArgs e) {

         // Header nodes carry no IFileSystemNode in Tag, so selecting one leaves the grid
         // unchanged.
         IFileSystemNode node = e.Node.Tag as IFileSystemNode;

         if (node != null) {
            _selectedNode = node;
            UpdateAttrs();
         }
      }
      #endregion Event Handlers

      private IFileSystemNode _selectedNode;

      /// <summary>
      /// The grid shows an ArrayList built from the selected node's Attributes, or nothing when no
      /// node is selected.
      /// </summary>
      public void UpdateAttrs() {
         if (_selectedNode == null) {
            dataGrid.DataSource = null;
         }
         else {           
            dataGrid.DataSource = new ArrayList(_selectedNode.Attributes);
         }
      }
   }
}
