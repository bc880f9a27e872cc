using System.Windows.Forms;

namespace GarroVik.UserControls2
{
    public partial class EnhancedSearchDataGridView
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btShowHiddenPanel = new System.Windows.Forms.Button();
            this.SearchPanel = new GarroVik.UserControls2.SearchPanel();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // btShowHiddenPanel
            // 
            this.btShowHiddenPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right))); 
            this.btShowHiddenPanel.BackColor = System.Drawing.SystemColors.Control;
            this.btShowHiddenPanel.FlatStyle = System.Windows.Forms.FlatStyle.Flat; 
            this.btShowHiddenPanel.Image = GarroVik.Properties.Resources.ArrowDown;  
            this.btShowHiddenPanel.Location = new System.Drawing.Point(0, 0); 
            this.btShowHiddenPanel.Name = "btShowHiddenPanel";
            this.btShowHiddenPanel.Size = new System.Drawing.Size(22, 22);
            this.btShowHiddenPanel.TabIndex = 0;
            this.btShowHiddenPanel.UseVisualStyleBackColor = false;
            this.btShowHiddenPanel.LocationChanged += new System.EventHandler(this.btShowHiddenPanel_LocationChanged);
            this.btShowHiddenPanel.Click += new System.EventHandler(this.ShowHiddenPanel_Click);
            // 
            // SearchPanel
            // 
            this.SearchPanel._AnimationSpeed = 4;
            this.SearchPanel._ChoosenColumn = 0;
            this.SearchPanel._SearchBackgroundColor = System.Drawing.SystemColors.Control;
            this.SearchPanel._UsedAsHiddenPanel = true;
            this.SearchPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.SearchPanel.BackColor = System.Drawing.SystemColors.Control;
            this.SearchPanel.Location = new System.Drawing.Point(0, 0);
            this.SearchPanel.Margin = new System.Windows.Forms.Padding(0);
            this.SearchPanel.Name = "SearchPanel";
            this.SearchPanel.Size = new System.Drawing.Size(172, 42);
            this.SearchPanel.TabIndex = 0;
            this.SearchPanel.Visible = false;
            // 
            // EnhancedSearchDataGridView
            // 
            this.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right; 
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        private Button btShowHiddenPanel;
        private SearchPanel SearchPanel;
    }
}
