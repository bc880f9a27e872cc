using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace GarroVik.UserControls2
{
    /// <summary>
    /// A split button whose button part toggles Checked and raises OnCheckChanged. Its drop-down
    /// menu items are made check-on-click and kept either as mutually exclusive options or as check
    /// boxes, with an optional default item.
    /// </summary>
    public class EnhancedToolStripSplitCheckButton : System.Windows.Forms.ToolStripSplitButton
    {
        #region class ToolBarButonSplitCheckButtonEventArgs
        /// <summary>
        /// The base arguments require a ToolBarButton, so a new, unconnected one is passed. Its
        /// Button property says nothing about this control; handlers must read SplitCheckButton.
        /// </summary>
        public class ToolBarButonSplitCheckButtonEventArgs
            : System.Windows.Forms.ToolBarButtonClickEventArgs
        {
            #region Constructors
            public ToolBarButonSplitCheckButtonEventArgs(EnhancedToolStripSplitCheckButton split_button)
                : base(new System.Windows.Forms.ToolBarButton("Dummy Button"))
            {
                this.SplitCheckButton = split_button;
            }
            #endregion

            #region Properties
            public EnhancedToolStripSplitCheckButton SplitCheckButton { get; set; }
            #endregion
        } // end of Class ToolBarButonSplitCheckButtonEventArgs
        #endregion

        #region Events and Delegates
        public delegate void SplitCheckButtonEventHandler(object source,
            System.EventArgs e);

        /// <summary>
        /// Raised only by a click on the button part with CheckOnClick on. Setting Checked in code
        /// raises nothing and does not repaint.
        /// </summary>
        public event SplitCheckButtonEventHandler OnCheckChanged;
        #endregion


        #region Fields
        private bool bChecked;
        private bool bMouseOver;
        private bool bActAsOptionButton;
        private int iDefaultItemIndex = -1;
        private bool bShown;
        #endregion

        #region Constructors
        public EnhancedToolStripSplitCheckButton()
        {
            this.bChecked = false;
            this.bMouseOver = false;
            this.CheckOnClick = true;
            this.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(OnDropDownItemClicked);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Indicates whether the button should toggle its selected state when 
        /// clicked.
        /// Raises SplitCheckButtonEvent
        /// </summary>
        [Category("UserDefined")]
        [Description("Indicates whether the button should toggle its selected state when clicked. Raises SplitCheckButtonEvent")]
        [DefaultValue(true)]
        public bool CheckOnClick { get; set; }

        /// <summary>
        /// Indicates whether the ToolStripSplitCheckButton is pressed in or not 
        /// pressed in.
        /// </summary>
        [Category("UserDefined")]
        [Description("Indicates whether the ToolStripSplitCheckButton is pressed in or not pressed in.")]
        [DefaultValue(false)]
        public bool Checked {
            get { return this.bChecked; }
            set { this.bChecked = value; }
        }

        /// <summary>
        /// DropDownToolStripMenuItems behave similar to option buttons or as check box elements (if set to false).
        /// </summary>
        [Category("UserDefined")]
        [Description("DropDownToolStripMenuItems behave similar to option buttons or as check box elements (if set to false).")]
        [DefaultValue(false)]
        public bool OptionButtonBehavior
        {
            get{return this.bActAsOptionButton;}
            set{this.bActAsOptionButton = value;}
        }

        /// <summary>
        /// DropDownToolStripMenuItem index which is always selected if none of the 
        /// others is selected. (-1 allows to disable all elements)
        /// </summary>
        [Category("UserDefined")]
        [Description("DropDownToolStripMenuItem index which is always selected if none of the others is selected. (-1 allows to disable all elements)")]
        [DefaultValue(-1)]
        public int DefaultItemIndex
        {
            get{return this.iDefaultItemIndex;}
            set{this.iDefaultItemIndex = value;}
        }
        #endregion

        #region Methods
        protected override void OnButtonClick(EventArgs e)
        {
            if (this.CheckOnClick)
            {
                // Checked is toggled before the event and before base.OnButtonClick, so both
                // OnCheckChanged and ButtonClick handlers see the new state.
                this.bChecked = !this.bChecked;
                if (null != this.OnCheckChanged)
                {
                    ToolBarButonSplitCheckButtonEventArgs tbbscbe = new ToolBarButonSplitCheckButtonEventArgs(this);
                    this.OnCheckChanged(this, tbbscbe);
                }
            }
            base.OnButtonClick(e);
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            this.bMouseOver = true;
            base.OnMouseEnter(e);
            // The hover flag only changes the highlight fill drawn while checked, but that change
            // needs a repaint to appear or vanish.
            this.Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this.bMouseOver = false;
            base.OnMouseLeave(e);
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Item setup waits for the first paint because DropDownItems are usually added after
            // construction. It runs once, so items added later get neither CheckOnClick nor the
            // initial selection pass.
            if (!this.bShown)
            {
                this.SetupToolStripMenuItems();
                this.UpdateSelectionState();
                this.bShown = true;
            }
            if (this.bChecked)
            {
                if (this.bMouseOver)
                {
                    // Alpha 64 of 255 gives a light translucent tint over the button part only,
                    // leaving the drop-down arrow unshaded.
                    using(Brush b = new SolidBrush(Color.FromArgb(64, SystemColors.MenuHighlight)))
                    {
                        e.Graphics.FillRectangle(b, this.ButtonBounds);
                    }
                }
                ControlPaint.DrawBorder(e.Graphics, e.ClipRectangle, SystemColors.MenuHighlight, ButtonBorderStyle.Solid);
                
            }
        }

        private void OnDropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Separators and other non-menu items give null here, which the selection logic treats
            // as no item clicked.
            this.UpdateSelectionState(e.ClickedItem as System.Windows.Forms.ToolStripMenuItem);
        }

        /// <summary>
        /// This is needed after initialization in order to get the selection of the ToolStripMenuItem up and running 
        /// and the menu items in order to show the correct selection upon menu down events for example.
        /// </summary>
        private void UpdateSelectionState()
        {
            if (true == this.OptionButtonBehavior)
            {
                //Getting here all items was just initialized... thus check the default menu item first

                //Check if there is a valid default index
                if((this.DefaultItemIndex >= 0) && (this.DefaultItemIndex <= this.DropDownItems.Count-1))
                {
                    int i = 0;
                    //Find the respective default item
                    ToolStripMenuItem defaultItem = null;
                    foreach (var item in this.DropDownItems)
                    {
                        // Every menu item is re-enabled here, undoing any disabling done in
                        // check-box mode.
                        if (item is ToolStripMenuItem)
                        {
                            (item as ToolStripMenuItem).Enabled = true;
                            if (i == this.DefaultItemIndex)
                            {
                                defaultItem = (ToolStripMenuItem)item;
                            }
                            i++;
                        }
                    }
                    if ((null != defaultItem) && (this.DefaultItemIndex >= 0))
                    {
                        // The default is handled as if it had been clicked, so every other menu
                        // item is unchecked.
                        this.UpdateSelectionState(defaultItem);
                        defaultItem.Checked = true;
                        return;
                    }
                }

                // Without a usable default, the first checked menu item is kept and all others are
                // unchecked.
                ToolStripMenuItem selItem = null;
                foreach (var item in this.DropDownItems)
                {
                    if ((null == selItem) && (item is ToolStripMenuItem) && (item as ToolStripMenuItem).Checked)
                    {
                        selItem = (ToolStripMenuItem)item;
                    }
                    if (null != selItem)
                    {
                        this.UpdateSelectionState(selItem);
                    }
                }
            }
            else
            {
                // Check-box mode gets no clicked item here, so the counter is just the number of
                // items already checked.
                this.UpdateSelectionDefaultItem(null);
            }
        }

        /// <summary>
        /// The function to be called when an individual check box element is selected.
        /// </summary>
        /// <param name="sender">The element which was selected.</param>
        private void UpdateSelectionState(ToolStripMenuItem sender)
        {
            if(this.OptionButtonBehavior)
            {
                this.UpdateSelectionOptionButton(sender);
            }
            else
            {
                this.UpdateSelectionDefaultItem(sender);
            }
        }
                
        /// <summary>
        /// The function to be called when an individual option button element is selected.
        /// </summary>
        /// <param name="clicked">The element which was selected.</param>
        private void UpdateSelectionOptionButton(ToolStripMenuItem clicked)
        {
            if(this.OptionButtonBehavior)
            {
                //Update the option buttons
                int iIndex = 0;
                int iCounter = 0;
                ToolStripMenuItem defaultItem = null;

                foreach (var item in this.DropDownItems)
                {
                    if (item is ToolStripMenuItem)
                    {
                        // The clicked item is counted with its Checked state inverted, and every
                        // other item counts when checked. iCounter is thus the number of items
                        // checked if the clicked item flips.
                        if ((!item.Equals(clicked) && (item as ToolStripMenuItem).Checked) ||
                            (item.Equals(clicked) && !(item as ToolStripMenuItem).Checked))
                        {
                            iCounter++;
                        }
                        // Every other menu item is unchecked, so at most the clicked item and the
                        // default can remain checked.
                        if (item != clicked)
                        {
                            (item as ToolStripMenuItem).Checked = false;
                        }
                        if (iIndex == this.DefaultItemIndex)
                        {
                            defaultItem = (ToolStripMenuItem)item;
                        }
                        iIndex++;
                    }
                }
                // If nothing would remain checked, the default item is made to end up checked so one
                // option stays on; a clicked default is left unchecked here so its own toggle turns it
                // on. With DefaultItemIndex at -1 no item is forced and all may be off.
                if ((null != defaultItem) && (this.DefaultItemIndex >= 0) && (iCounter == 0))
                {
                    defaultItem.Checked = !defaultItem.Equals(clicked);
                }
            }
        }

        private void UpdateSelectionDefaultItem(ToolStripMenuItem clicked)
        {
            if(!this.OptionButtonBehavior)
            {
                //Check if there is a valid default index
                if((this.DefaultItemIndex >= 0) && (this.DefaultItemIndex <= this.DropDownItems.Count-1))
                {
                    //Update the check buttons
                    int iIndex = 0;
                    int iCounter = 0;
                    ToolStripMenuItem defaultItem = null;

                    foreach (var item in this.DropDownItems)
                    {
                        if (item is ToolStripMenuItem)
                        {
                            if ((!item.Equals(clicked) && (item as ToolStripMenuItem).Checked) ||
                                (item.Equals(clicked) && !(item as ToolStripMenuItem).Checked))
                            {
                                iCounter++;
                            }
                            if (iIndex == this.DefaultItemIndex)
                            {
                                defaultItem = (ToolStripMenuItem)item;
                            }
                            iIndex++;
                        }
                    }
                    if ((null != defaultItem) && (this.DefaultItemIndex >= 0))
                    {
                        if (iCounter == 0)
                        {
                            // With nothing checked, the default is checked and disabled, so the
                            // last check cannot be removed by clicking it.
                            defaultItem.Enabled = false;
                            defaultItem.Checked = true;
                        }
                        else
                        {
                            // The default stays enabled unless it is the only checked item. It is
                            // enabled when two or more items are checked, or when exactly one is
                            // and that one is not the default.
                            defaultItem.Enabled = ((iCounter>1) || ((iCounter==1) && ((defaultItem.Equals(clicked) && defaultItem.Checked) || (!defaultItem.Equals(clicked) && !defaultItem.Checked))));
                        }
                    }
                }
            }
        }

        private void SetupToolStripMenuItems()
        {
            foreach (var item in this.DropDownItems)
            {
                if (item is ToolStripMenuItem)
                {
                    (item as ToolStripMenuItem).CheckOnClick = true;
                }
            }
        }
        #endregion

        #region Component Designer generated code

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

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
            this.components = new System.ComponentModel.Container();
        }
        #endregion Component Designer generated code

    }
}
