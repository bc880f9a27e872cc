/*
 * Provides a search box that slides in from an edge of its parent control, lets the user choose
 * columns by checkboxes, and raises events to run or clear a search. The caller adds columns with
 * AddCheckBox, which also allows searching, and then calls ShowSearchBox. A 10 ms timer then
 * drives two animations: MovePanel slides the panel toward or away from pPreferLocation, and
 * ResizePanelForCompactMode shrinks the panel to the search button's height or grows it back. The
 * timer also watches the mouse to decide when to collapse or hide the panel. The overridden
 * Location, Size and BaseLocation setters share flags with the LocationChanged and SizeChanged
 * handlers, so that animation moves are not saved as the user's preferred location. Searches leave
 * through StartSearch with the text, the ignore-case flag and the selected column names, and
 * clearing the text raises RemoveSearch.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;


namespace GarroVik.UserControls2
{
    /// <summary>
    /// A user control holding a text box, a search button, an ignore-case checkbox and a panel of
    /// column checkboxes stacked below them.
    /// </summary>
    public class SearchPanel : UserControl
    {
        
        /// <summary>
        /// Fixed width of the panel; the search button sits at x 150 with width 22, so its right
        /// edge meets this width.
        /// </summary>
        private const int CONTROL_SIZE_WIDTH = 172;
        /// <summary>
        /// Height of the open panel with no column checkboxes: the text box row plus the
        /// ignore-case row, which ends where paCheckBoxGroup starts at y 42.
        /// </summary>
        private const int CONTROL_SIZE_HEIGHT_MIN = 42;
        /// <summary>
        /// Each column checkbox adds this many pixels, so the full open height is 42 + 20 *
        /// checkbox count, for example 82 with two columns.
        /// </summary>
        private const int FILTER_CHECKBOX_HEIGHT = 20;

        // Grid colors
        private Color cBackgroundColor = SystemColors.Control;

        // Other options
        enumDirection enPropertyDirection;
        /// <summary>
        /// Slide target when shown; only the axis across the slide direction is kept from user
        /// moves (X for up/down, Y for left/right).
        /// </summary>
        private Point pPreferLocation = new Point(0, 0); // Last custom location from the user

        private bool bUsedAsHiddenPanel;                 // Determines that the searchpanel is visible in the container
        private int iTimeAfterLeave = 500;              // Time to close the searchpanel if the user leaves it
        private bool bInstantSearch;                    // Do a search with every keypress
        private int iAnimationSpeed = 4;                // Speed of the opening and closing animation
        /// <summary>
        /// Stored zero-based; the _ChoosenColumn property exposes it shifted by one.
        /// </summary>
        private int iChoosenColumn = -1;                // Number of the column in which is searched by the instantsearch
        private bool bShowColumnSelection = true;

        /// <summary>
        /// Set by BaseLocation so the next Location set does not overwrite pPreferLocation; the
        /// Location setter clears it again.
        /// </summary>
        private bool bTomyStuffasdf;

        // Timer and timer variables
        private Timer tTimer;                           // Timer for closing and opening
        /// <summary>
        /// Milliseconds counted in 10 ms steps while the mouse is outside the panel, compared with
        /// iTimeAfterLeave.
        /// </summary>
        private int iTimerLeaveCount;                   // Time that the control was left without entering again
        private int iDiffToPrefLocationX;               // Difference to the gridcontrol in X-Axis
        private int iDiffToPrefLocationY;               // Difference to the gridcontrol in Y-Axis

        /// <summary>
        /// Set by AddCheckBox; ShowSearchBox hides the panel instead of showing it while this is
        /// false.
        /// </summary>
        private bool bSearchAllowed;
        private bool bCompactMode;                      // Shows that the control is closed
        private bool bCompactAnimationActive;           // Shows that the compact animation is active
        private bool bMoveActive;                       // Shows that the move animation is active
        private bool bShown;                            // Shows that the control is shown
        /// <summary>
        /// Tells ucSearchPanel_LocationChanged to skip saving a location that was set in code; the
        /// handler clears it every time it runs.
        /// </summary>
        private bool bChangeLocationWithoutSave;
        private bool bFirstSearchStarted;

        // Delegates
        public delegate void delegateStartSearch(string sTextToSearch, bool bIgnoreCase, List<string> liColumnsToSearch);
        public delegate void delegateRemoveSearch();
        public event delegateStartSearch StartSearch;
        public event delegateRemoveSearch RemoveSearch;

        /// <summary>
        /// Edge of the parent the panel slides out through when hidden.
        /// </summary>
        public enum enumDirection
        {
            up,
            down,
            right,
            left
        }

        #region Properties

        [Description("Relocate panel if filter checkbox has been added")]
        [Category("SpezialSetting"), DefaultValue(false), Browsable(true)]
        public bool _UsedAsHiddenPanel
        {
            get
            {
                return bUsedAsHiddenPanel;
            }
            set
            {
                bUsedAsHiddenPanel = value;
            }
        }

        [Description("Show column selection")]
        [Category("SpezialSetting"), DefaultValue(true), Browsable(false)]
        public bool _ShowColumnSelection
        {
            get
            {
                return bShowColumnSelection;
            }
            set
            {
                // Turning selection on also sets _ChoosenColumn to -1, which stores -2 internally,
                // so the single-column branches (which need an index above -1) are not taken.
                bShowColumnSelection = value;
                if (value)
                {
                    _ChoosenColumn = -1;
                }
            }
        }

        [Description("Choose Column")]
        [Category("SpezialSetting"), DefaultValue(-1), Browsable(false)]
        public int _ChoosenColumn
        {
            // Returns the internal zero-based index plus one; setting 3 stores 2, which
            // StartSearchInt then uses to index paCheckBoxGroup.Controls.
            get
            {
                return iChoosenColumn + 1;
            }
            set
            {
                iChoosenColumn = value - 1;
            }
        }

        [Description("Active instant search")]
        [Category("SpezialSetting"), DefaultValue(false), Browsable(false)]
        public bool _InstantSearch
        {
            get
            {
                return bInstantSearch;
            }
            set
            {
                bInstantSearch = value;
            }
        }

        [Description("Animation speed (in pixl/10ms)")]
        [Category("SpezialSetting"), DefaultValue(1), Browsable(false)]
        public int _AnimationSpeed
        {
            get
            {
                return iAnimationSpeed;
            }
            set
            {
                // Values are pixels moved per timer tick; anything outside 1..25 throws rather
                // than being clamped.
                if (value < 1 || 25 < value)
                {
                    throw new Exception("The speed has to be between 1 and 25!");
                }

                iAnimationSpeed = value;
            }
        }

        [Description("Time to hide the search after leaving it (in ms)")]
        [Category("SpezialSetting"), DefaultValue(500), Browsable(false)]
        public int _ShowTimeAfterLeave
        {
            get
            {
                return iTimeAfterLeave;
            }
            set
            {
                // With 10 ms ticks the leave counter passes 500 on the 51st tick outside the
                // panel, so the default hides after about 510 ms.
                if (value < 10 || 5000 < value)
                {
                    throw new Exception("The time has to be between 10 and 5000!");
                }

                iTimeAfterLeave = value;
            }
        }

        [Description("Background color of the search panel")]
        [Category("SpezialSetting"), Browsable(false)]
        public Color _SearchBackgroundColor
        {
            get
            {
                return cBackgroundColor;
            }
            set
            {
                cBackgroundColor = value;
            }
        }

        [Description("Direction where the searchpanel will move")]
        [Category("SpezialSetting"), DefaultValue(enumDirection.up), Browsable(true)]
        public enumDirection _MoveDirection
        {
            get
            {
                return enPropertyDirection;
            }
            set
            {
                enPropertyDirection = value;
            }
        }

        #region Control property override
        [Browsable(true)]
        public new Point Location
        {
            get
            {
                return base.Location;
            }
            // Setting Location from outside marks the change as unsaved for the LocationChanged
            // handler and, unless BaseLocation set the flag, takes the whole point as the new
            // preferred location. LocationChanged only fires when the point really changes, so a
            // set to the current location leaves bChangeLocationWithoutSave set until the next
            // move. Exceptions are swallowed.
            set
            {
                try
                {
                    bChangeLocationWithoutSave = true;
                    if (this != null)
                    {
                        base.Location = value;

                        // Set the prefer location for the other axis
                        if (!bTomyStuffasdf)
                        {
                            pPreferLocation = value;
                        }
                    }

                    bTomyStuffasdf = false;
                }
                catch (Exception e)
                {
                    // "Location" cannot overridden
                    // -> Location are set by ucSearchPanel_LocationChanged
                }
            }
        }

        [Browsable(false)]
        public new Size Size
        {
            get
            {
                return base.Size;
            }
            // The value passed in is used only during the compact animation; otherwise the height
            // is forced to the button height when compact or to 42 plus the checkbox panel height
            // when open, which is why AddCheckBox can assign an empty Size just to trigger the
            // recalculation.
            set
            {
                try
                {
                    Size sSize = base.Size;
                    if (bCompactAnimationActive)
                    {
                        base.Size = value;
                    }
                    else if (bCompactMode && Size.Height != btSearch.Size.Height)
                    {
                        // Compact height equals the search button height, 22 pixels, leaving only
                        // the top row visible.
                        base.Size = new Size(CONTROL_SIZE_WIDTH, btSearch.Size.Height);
                    }
                    else if (!bCompactMode && Size.Height != CONTROL_SIZE_HEIGHT_MIN + FILTER_CHECKBOX_HEIGHT * paCheckBoxGroup.Controls.Count )
                    {
                        // paCheckBoxGroup.Height is 20 per visible checkbox, set in AddCheckBox,
                        // so this matches the height the condition checks against.
                        base.Size = new Size(CONTROL_SIZE_WIDTH, CONTROL_SIZE_HEIGHT_MIN + paCheckBoxGroup.Height);
                    }
                }
                catch (Exception e)
                {
                    // "Size" cannot overridden
                    // -> Size are set by ucSearchPanel_SizeChanged
                }
            }
        }

        [Browsable(false)]
        public new Size MinimumSize
        {
            get
            {
                return base.MinimumSize;
            }
            // Assignments are ignored so the size limits stay as set by InitializeComponent.
            set
            {
                // "MinimumSize" are set in design



            }
        }

        [Browsable(false)]
        public new Size MaximumSize
        {
            get
            {
                return base.MaximumSize;
            }
            set
            {
                // "MaximumSize" are set in design
            }
        }

        /// <summary>
        /// Always reports false and forces the base value off, since the height is driven by the
        /// Size setter and the animations.
        /// </summary>
        [Browsable(false)]
        public new bool AutoSize
        {
            get
            {
                // "AutoSize" are set through animation
                return false;
            }
            set
            {
                // "AutoSize" is fixed deactive
                base.AutoSize = false;
            }

        }

        [Browsable(false)]
        public new AutoSizeMode AutoSizeMode
        {
            get
            {
                // "AutoSizeMode" is set to default
                return AutoSizeMode.GrowOnly;


            }
            set
            {
                // "AutoSizeMode" is fixed to default
                base.AutoSizeMode = AutoSizeMode.GrowOnly;
            }
        }

        /// <summary>
        /// Internal moves go through here: setting bTomyStuffasdf before calling Location keeps
        /// pPreferLocation unchanged, and the unsaved flag stops the LocationChanged handler from
        /// recording animation positions.
        /// </summary>
        private Point BaseLocation
        {
            get
            {
                return base.Location;
            }
            set
            {

                try
                {
                    bChangeLocationWithoutSave = true;
                    bTomyStuffasdf = true;
                    if (this != null)
                    {
                        Location = value;
                    }
                }
                catch (Exception e)
                {
                    // Location are set by ucSearchPanel_LocationChanged
                }
            }
        }

        #endregion

        #endregion


        #region Startup
        /// <summary>
        /// The panel starts invisible and with the timer stopped; ShowSearchBox makes it visible
        /// and starts the slide.
        /// </summary>
        public SearchPanel()
        {
            InitializeComponent();

            // Construct the control hidden with closed search
            Visible = false;

            // Construct timer
            tTimer = new Timer();
            // One tick every 10 ms; Timer_Tick adds 10 to the leave counter per tick to match this
            // interval.
            tTimer.Interval = 10;
            tTimer.Tick += new EventHandler(Timer_Tick);
            tTimer.Stop();
        }

        ~SearchPanel()
        {
            if (tTimer != null)
            {
                tTimer.Stop();
                tTimer = null;
            }
        }
        #endregion


        #region public functions
        /// <summary>
        /// Adds a new checkbox to the checkbox bar
        /// </summary>
        /// <param name="sCheckBoxName">Visible name of the checkbox</param>
        /// <param name="sColumnName">Column to hide/show by the checkbox</param>
        public void AddCheckBox(string sCheckBoxName, string sColumnName)
        {

            CheckBox cbCheckBox = new CheckBox();

            //control color
            BackColor = cBackgroundColor;

            // With column selection each checkbox is visible and stacked under the previous one;
            // without it the checkbox is a hidden, zero-size holder whose Name is the only thing
            // StartSearchInt reads.
            if (bShowColumnSelection)
            {

                // Set property
                bSearchAllowed = true;
                // Set up new checkbox
                cbCheckBox.Text = sCheckBoxName;
                cbCheckBox.Name = sColumnName;
                // paCheckBoxGroup.Height is 20 times the existing count here, so the new box lands
                // directly below the last one (y 0, 20, 40, ...).
                cbCheckBox.Location = new Point(10, paCheckBoxGroup.Height);
                cbCheckBox.Checked = true;

                cbCheckBox.Size = new Size(cbCheckBox.Size.Width, FILTER_CHECKBOX_HEIGHT);

                // Add index change event to checkbox
                cbCheckBox.MouseEnter += Controls_MouseEnter;
                // Toggling a column starts a search right away through ControlBox_CheckedChange.
                cbCheckBox.CheckedChanged += ControlBox_CheckedChange;
                
                // Add control to the panel and resize
                paCheckBoxGroup.Controls.Add(cbCheckBox);
                // Growing the group panel first is needed because the Size setter below takes the
                // open height from paCheckBoxGroup.Height.
                paCheckBoxGroup.Size = new Size(CONTROL_SIZE_WIDTH, FILTER_CHECKBOX_HEIGHT * paCheckBoxGroup.Controls.Count);
                // The empty Size is ignored by the overridden setter, which resizes to the height
                // for the new checkbox count.
                Size = new Size();
            }
            else
            {
                // Set property
                bSearchAllowed = true;
                // Set up new checkbox
                cbCheckBox.Text = sCheckBoxName;
                cbCheckBox.Name = sColumnName;
                // Hidden checkboxes do not grow paCheckBoxGroup, so the panel height stays at 42
                // in this mode.
                cbCheckBox.Visible = false;
                cbCheckBox.AutoSize = false;
                cbCheckBox.Size = new Size(0,0);
                cbCheckBox.Location = new Point(0, 0);


                // Add control to the panel
                paCheckBoxGroup.Controls.Add(cbCheckBox);
            }

            // A hidden panel is parked just outside the parent on its slide edge, keeping the
            // preferred coordinate on the other axis, so the first ShowSearchBox slides it in from
            // there.
            if (bUsedAsHiddenPanel)
            {
                if (Parent != null && !Parent.IsDisposed)
                    {
                        switch (enPropertyDirection)
                        {
                            case enumDirection.up:
                                // Moving up parks the panel a full height above the parent's top,
                                // for example y -62 with one checkbox.
                                BaseLocation = new Point(pPreferLocation.X, -Size.Height);
                                break;
                            case enumDirection.down:
                                BaseLocation = new Point(pPreferLocation.X, Parent.Height);
                                break;
                            case enumDirection.left:
                                BaseLocation = new Point(-Width, pPreferLocation.Y);
                                break;
                            case enumDirection.right:
                                BaseLocation = new Point(Parent.Width, pPreferLocation.Y);
                                break;
                        }
                }
            }
        }

        /// <summary>
        /// Show the searchbox
        /// </summary>
        public void ShowSearchBox()
        {
            // The panel is shown only after at least one AddCheckBox call; with column selection
            // off it also needs a non-negative chosen index that is not beyond the checkbox count.
            if (bSearchAllowed)
            {
                if ((bShowColumnSelection)  || ((!bShowColumnSelection) && (paCheckBoxGroup.Controls.Count >= iChoosenColumn) && (iChoosenColumn > -1)))
                { 
                    this.Visible = true;
                    // Starting the move only when the timer is idle stops a second call from
                    // restarting an animation already in progress.
                    if (!tTimer.Enabled)
                    {
                        bMoveActive = true;
                        tTimer.Start();
                    }
                }
            }
            else
            {
                this.Visible = false;
            }
        }

        /// <summary>
        /// Force the hidde of the searchbox
        /// </summary>
        public void ForceSearchBoxToHidde()
        {

        }
        #endregion

        #region Control events
        private void btSearch_Click(object sender, EventArgs e)
        {
            // Start a search

            StartSearchInt();
            
        }

        /// <summary>
        /// Start the compact mode of the search box
        /// </summary>
        private void Controls_MouseEnter(object sender, EventArgs e)
        {
            // Entering any child control while collapsed starts the compact animation, which grows
            // the panel back because bCompactMode is true.
            if (bCompactMode)
            {
                bCompactAnimationActive = true;
            }
        }

        /// <summary>
        /// Protocol the loacation of the search box for revisit
        /// </summary>
        private void ucSearchPanel_LocationChanged(object sender, EventArgs e)
        {
            // Safe the location
            if (!bMoveActive && !bCompactAnimationActive && !bChangeLocationWithoutSave)
            {
                // Only user-driven moves reach this switch; it keeps the coordinate across the
                // slide direction, since the other one is set by the slide itself.
                switch (enPropertyDirection)
                {
                    case enumDirection.up:
                        pPreferLocation = new Point(Location.X, pPreferLocation.Y);
                        break;
                    case enumDirection.down:
                        pPreferLocation = new Point(Location.X, pPreferLocation.Y);
                        break;
                    case enumDirection.left:
                        pPreferLocation = new Point(pPreferLocation.X, Location.Y);
                        break;
                    case enumDirection.right:
                        pPreferLocation = new Point(pPreferLocation.X, Location.Y);
                        break;
                }
            }
            // Cleared even when nothing was saved, so each code-driven Location set suppresses
            // only one LocationChanged event.
            bChangeLocationWithoutSave = false;
        }

        /// <summary>
        /// Give more place to the search box while open-/closing
        /// </summary>
        private void ucSearchPanel_SizeChanged(object sender, EventArgs e)
        {
            // Only the down direction compensates: the top edge moves by the height lost, which
            // keeps the bottom edge in place. For example, with full height 42 and current height
            // 22, Y becomes pPreferLocation.Y + 20.
            if (bCompactAnimationActive)
            {

                switch (enPropertyDirection)
                {
                    case enumDirection.up: // nach oben
                        break;
                    case enumDirection.down: // nach unten
                        BaseLocation = new Point(pPreferLocation.X, pPreferLocation.Y + ((CONTROL_SIZE_HEIGHT_MIN + FILTER_CHECKBOX_HEIGHT * paCheckBoxGroup.Controls.Count) - Height));
                        break;
                    case enumDirection.left: // nach links
                        break;
                    case enumDirection.right: // nach rechts
                        break;
                }
            }
        }

        /// <summary>
        /// Start a search
        /// </summary>
        private void tbSearch_KeyUp(object sender, KeyEventArgs e)
        {
            // Only for instasearch
            if (bInstantSearch)
            {
                // Start a search
                StartSearchInt();
            }
        }

        /// <summary>
        /// Start a search
        /// </summary>
        private void ControlBox_CheckedChange(object sender,EventArgs e)
        {
            StartSearchInt();
        }

        /// <summary>
        /// Timer animation of the search box
        /// </summary>
        private void Timer_Tick(object sender, EventArgs e)
        {
            // Exceptions during a tick are swallowed so that overlapping animations do not stop
            // the timer.
            try
            {
                // Trigger animation
                if (bCompactAnimationActive)
                {
                    ResizePanelForCompactMode();
                }
                // The slide runs after the resize in the same tick, so both animations can advance
                // together.
                if (bMoveActive)
                {
                    MovePanel();
                }

                // Show/hide panel on mouse pos
                if (MousePositionCheck())
                {
                    // Reset hide timer
                    if ((tbSearch.Text.Length != 0) && (!bCompactMode))
                    {
                        // Mouse outside with text entered and the panel open: the panel collapses
                        // to the button row instead of hiding.
                        iTimerLeaveCount = 0;
                        bCompactAnimationActive = true;
                    }
                    else if (!tbSearch.Focused && !bMoveActive && tbSearch.Text.Length == 0)
                    {
                        // Time mouse was left
                        iTimerLeaveCount = iTimerLeaveCount + 10;
                        // Once the time outside exceeds iTimeAfterLeave with an empty, unfocused
                        // box, a collapsed panel is grown back and the slide-out starts; MovePanel
                        // resets the counter when the slide ends.
                        if (iTimerLeaveCount > iTimeAfterLeave)
                        {
                            // Switch to compact until mouse return
                            if (bCompactMode)
                            {
                                bCompactAnimationActive = true;
                            }

                            // Switch hide state
                            bMoveActive = true;

                        }
                        
                    }
                    else
                    {
                        // The counter restarts when the box has focus, the panel is moving, or it
                        // is already compact with text in it.
                        iTimerLeaveCount = 0;
                    }
                }
                
            }
            catch (Exception ex)
            {
                // Pin over animation overlapp
            }
        }

        /// <summary>
        /// Returns false only when the mouse is strictly inside the panel's screen rectangle and
        /// true otherwise, so true means the mouse is outside.
        /// </summary>
        private bool MousePositionCheck()
        {
            if (this.PointToScreen(Point.Empty).X < MousePosition.X)
                if (MousePosition.X < this.PointToScreen(Point.Empty).X + this.Size.Width)
                    if (this.PointToScreen(Point.Empty).Y < MousePosition.Y)
                        if (MousePosition.Y < this.PointToScreen(Point.Empty).Y + this.Size.Height)
                            return false;

            return true;
        }

        private void MovePanel()
        {
            Control cParent = Parent;
            int iChangeValue = 0;
            int iNewX = 0;
            int iNewY = 0;
            int iTargetX = 0;
            int iTargetY = 0;

            // The panel is disabled for the whole slide and enabled again only when the target is
            // reached.
            if (Enabled)
            {
                Enabled = false;
            }

            // Without a live parent there is no edge to slide to, so the animation stops and the
            // timer with it.
            if (cParent == null || cParent.IsDisposed)
            {
                tTimer.Stop();
                return;
            }

            // Each case picks a target on the slide axis: off the parent edge when bShown is true,
            // or pPreferLocation when false. It steps by iAnimationSpeed, and the last step uses
            // the remainder so it lands exactly on the target.
            switch (enPropertyDirection)
            {
                case enumDirection.up: // up
                    iTargetX = iNewX = pPreferLocation.X;
                    if (bShown)
                    {
                        iTargetY = -Height;
                        // Example for hiding upward with height 42 and speed 4 from y 0: steps of
                        // 4 reach -40, then -42 <= -44 fails and the step is -((-42 - -40) % 4) =
                        // 2, landing on -42.
                        iChangeValue = iTargetY <= Location.Y - iAnimationSpeed ? iAnimationSpeed : -((iTargetY - Location.Y) % iAnimationSpeed);
                        iNewY = Location.Y - iChangeValue;
                    }
                    else
                    {
                        iTargetY = pPreferLocation.Y;
                        // Example for showing upward with target 10 and speed 4 from -42: steps of
                        // 4 reach 6, then 10 >= 10 still gives 4 and lands on 10 exactly.
                        iChangeValue = iTargetY >= Location.Y + iAnimationSpeed ? iAnimationSpeed : ((iTargetY - Location.Y) % iAnimationSpeed);
                        iNewY = Location.Y + iChangeValue;
                    }
                    break;
                case enumDirection.down: // down
                    iTargetX = iNewX = pPreferLocation.X;
                    if (bShown)
                    {
                        iTargetY = cParent.Height;
                        // Hiding downward slides the panel's top to the parent's bottom edge,
                        // moving it fully out of view.
                        iChangeValue = iTargetY >= Location.Y + iAnimationSpeed ? iAnimationSpeed : (iTargetY - Location.Y) % iAnimationSpeed;
                        iNewY = Location.Y + iChangeValue;
                    }
                    else
                    {
                        iTargetY = pPreferLocation.Y;
                        iChangeValue = iTargetY <= Location.Y - iAnimationSpeed ? iAnimationSpeed : -((iTargetY - Location.Y) % iAnimationSpeed);
                        iNewY = Location.Y - iChangeValue;
                    }
                    break;
                case enumDirection.left: // left
                    iTargetY = iNewY = pPreferLocation.Y;
                    if (bShown)
                    {
                        iTargetX = -Width;
                        iChangeValue = iTargetX <= Location.X - iAnimationSpeed ? iAnimationSpeed : -((iTargetX - Location.X) % iAnimationSpeed);
                        iNewX = Location.X - iChangeValue;
                    }
                    else
                    {
                        iTargetX = pPreferLocation.X;
                        iChangeValue = iTargetX >= Location.X + iAnimationSpeed ? iAnimationSpeed : (iTargetX - Location.X) % iAnimationSpeed;
                        iNewX = Location.X + iChangeValue;
                    }
                    break;
                case enumDirection.right: // right
                    iTargetY = iNewY = pPreferLocation.Y;
                    if (bShown)
                    {
                        iTargetX = cParent.Width;
                        iChangeValue = iTargetX >= Location.X + iAnimationSpeed ? iAnimationSpeed : (iTargetX - Location.X) % iAnimationSpeed;
                        iNewX = Location.X + iChangeValue;
                    }
                    else
                    {
                        iTargetX = pPreferLocation.X;
                        iChangeValue = iTargetX <= Location.X - iAnimationSpeed ? iAnimationSpeed : -((iTargetX - Location.X) % iAnimationSpeed);
                        iNewX = Location.X - iChangeValue;
                    }
                    break;
            }

            // Check if animation is done
            if (iTargetY == Location.Y && iTargetX == Location.X)
            {
                // The target is checked against the current position before moving, so completion
                // is detected one tick after the last step. Completion toggles bShown, stops the
                // timer after hiding or focuses the text box after showing; until then each tick
                // applies the new point through BaseLocation so the preferred location is kept.
                bMoveActive = false;
                bShown = !bShown;
                iTimerLeaveCount = 0;
                Enabled = true;

                if (!bShown)
                {
                    // Stop animation
                    tTimer.Stop();
                }
                else
                {
                    tbSearch.Focus();
                }
            }
            else
            {
                // Set new position
                BaseLocation = new Point(iNewX, iNewY);
            }
        }

        /// <summary>
        /// Shrinks toward the button height while open, or grows toward 42 + 20 per checkbox while
        /// compact, one step per tick, and flips bCompactMode when the target height is reached.
        /// </summary>
        private void ResizePanelForCompactMode()
        {
            int iChangeValue;

            if (!bCompactMode)
            {
                // Example with speed 4 from 42: heights 38, 34, 30, 26, then 22 <= 22 still allows
                // 4 and lands on 22, the button height.
                iChangeValue = btSearch.Size.Height <= Size.Height - iAnimationSpeed ? iAnimationSpeed : -((btSearch.Size.Height - Size.Height) % iAnimationSpeed);
                Size = new Size(CONTROL_SIZE_WIDTH, Size.Height - iChangeValue);
                if (Size.Height == btSearch.Size.Height)
                {
                    bCompactAnimationActive = false;
                    bCompactMode = true;
                }
            }
            else
            {
                // The target uses the checkbox count, so with hidden checkboxes it can be taller
                // than the 42 that the Size setter uses outside animation.
                int iTargetHeight = CONTROL_SIZE_HEIGHT_MIN + FILTER_CHECKBOX_HEIGHT * paCheckBoxGroup.Controls.Count;
                iChangeValue = iTargetHeight >= Size.Height + iAnimationSpeed ? iAnimationSpeed : (iTargetHeight - Size.Height) % iAnimationSpeed;
                Size = new Size(CONTROL_SIZE_WIDTH, Size.Height + iChangeValue);
                if (Size.Height == iTargetHeight)
                {
                    bCompactAnimationActive = false;
                    bCompactMode = false;
                }
            }
        }

        /// <summary>
        /// Collects the columns to search and raises StartSearch, which must have a subscriber
        /// before any search is triggered, since it is invoked directly.
        /// </summary>
        private void StartSearchInt()
        {

            // Add all enabled columns to filter
            List<string> liColumnsToSearch = new List<string>();

            if (bShowColumnSelection)
            {
                // Every control in paCheckBoxGroup is cast to CheckBox; AddCheckBox is the only
                // code shown that adds controls to it.
                foreach (Control cControl in paCheckBoxGroup.Controls)
                {
                    if (((CheckBox)cControl).Checked)
                    {
                        liColumnsToSearch.Add(cControl.Name);
                    }
                }
            }
            else
            {
                // In single-column mode the search goes to the column at iChoosenColumn only; with
                // a negative index nothing is raised.
                if ((paCheckBoxGroup.Controls.Count >= iChoosenColumn) && (iChoosenColumn > -1))
                { 
                    liColumnsToSearch.Add(paCheckBoxGroup.Controls[iChoosenColumn].Name);
                }
                else
                {
                    return;
                }
            }

            StartSearch.Invoke(tbSearch.Text, cbIgnoreCase.Checked, liColumnsToSearch);
        }

        /// <summary>
        /// When placed in a parent, records the starting position on the slide axis as the
        /// preferred location for the edge the panel is anchored to and slides toward.
        /// </summary>
        private void SearchPanel_ParentChanged(object sender, EventArgs e)
        {
            if (Parent != null && !Parent.IsDisposed)
            {
                if ((Anchor & AnchorStyles.Left) != 0 && enPropertyDirection == enumDirection.left)
                {
                    iDiffToPrefLocationX = Location.X;
                    pPreferLocation = new Point(Location.X, pPreferLocation.Y);
                }
                if ((Anchor & AnchorStyles.Right) != 0 && enPropertyDirection == enumDirection.right)
                {
                    iDiffToPrefLocationX = Location.X - Parent.Width;
                    pPreferLocation = new Point(pPreferLocation.X, pPreferLocation.Y);
                }
                if ((Anchor & AnchorStyles.Bottom) != 0 && enPropertyDirection == enumDirection.down)
                {
                    iDiffToPrefLocationY = Location.Y - Parent.Height;
                    pPreferLocation = new Point(pPreferLocation.X, Location.Y);
                }
                if ((Anchor & AnchorStyles.Top) != 0 && enPropertyDirection == enumDirection.up)
                {
                    iDiffToPrefLocationY = Location.Y;
                    pPreferLocation = new Point(pPreferLocation.X, Location.Y);
                }
            }
        }

        /// <summary>
        /// Emptying the text raises RemoveSearch, which must have a subscriber; this also fires
        /// when FirstSearchStarted clears existing text.
        /// </summary>
        private void tbSearch_TextChanged(object sender, EventArgs e)
        {
            if (tbSearch.Text.Length == 0)
            {
                RemoveSearch.Invoke();
            }
        }

        /// <summary>
        /// The first key press clears the starting text before Return can start a search.
        /// </summary>
        private void tbSearch_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {

            FirstSearchStarted();
            

            if (e.KeyData == Keys.Return)
            {
                StartSearchInt();
            }
        }

        /// <summary>
        /// When there is an mouse event on the search textbox, delete the standard text
        /// </summary>
        private void tbSearch_MouseClick(object sender, MouseEventArgs e)
        {
            FirstSearchStarted();
        }

        /// <summary>
        /// Runs once per panel: it resets the text color and clears the box both by a simulated
        /// Delete and by setting Text, after which bFirstSearchStarted stays true.
        /// </summary>
        private void FirstSearchStarted()
        {
            if (!bFirstSearchStarted)
            {
                bFirstSearchStarted = true;
                tbSearch.ForeColor = SystemColors.WindowText;
                tbSearch.SelectAll();
                SendKeys.Send("{DEL}");
                tbSearch.Text = "";
            }               
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only components added to the container are disposed here; the animation timer is
            // stopped in the finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btSearch = new System.Windows.Forms.Button();
            this.tbSearch = new GarroVik.UserControls2.EnhancedHintTextBox();
            this.cbIgnoreCase = new System.Windows.Forms.CheckBox();
            this.paCheckBoxGroup = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // btSearch
            // 
            this.btSearch.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.btSearch.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btSearch.Image = global::GarroVik.Properties.Resources.ViewImage;
            this.btSearch.Location = new System.Drawing.Point(150, 0);
            this.btSearch.Margin = new System.Windows.Forms.Padding(0);
            this.btSearch.Name = "btSearch";
            this.btSearch.Size = new System.Drawing.Size(22, 22);
            this.btSearch.TabIndex = 0;
            this.btSearch.UseVisualStyleBackColor = false;
            this.btSearch.Click += new System.EventHandler(this.btSearch_Click);
            this.btSearch.MouseEnter += new System.EventHandler(this.Controls_MouseEnter);
            // 
            // tbSearch
            // 
            this.tbSearch._HintText = "Input search text";
            this.tbSearch.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.5F);
            this.tbSearch.ForeColor = System.Drawing.Color.Black;
            this.tbSearch.Location = new System.Drawing.Point(0, 0);
            this.tbSearch.Margin = new System.Windows.Forms.Padding(0);
            this.tbSearch.Name = "tbSearch";
            this.tbSearch.Size = new System.Drawing.Size(150, 20);
            this.tbSearch.TabIndex = 1;
            this.tbSearch.MouseClick += new System.Windows.Forms.MouseEventHandler(this.tbSearch_MouseClick);
            this.tbSearch.TextChanged += new System.EventHandler(this.tbSearch_TextChanged);
            this.tbSearch.KeyUp += new System.Windows.Forms.KeyEventHandler(this.tbSearch_KeyUp);
            this.tbSearch.MouseEnter += new System.EventHandler(this.Controls_MouseEnter);
            this.tbSearch.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.tbSearch_PreviewKeyDown);
            // 
            // cbIgnoreCase
            // 
            this.cbIgnoreCase.Checked = true;
            this.cbIgnoreCase.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbIgnoreCase.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.5F);
            this.cbIgnoreCase.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.cbIgnoreCase.Location = new System.Drawing.Point(82, 23);
            this.cbIgnoreCase.Name = "cbIgnoreCase";
            this.cbIgnoreCase.Size = new System.Drawing.Size(87, 17);
            this.cbIgnoreCase.TabIndex = 2;
            this.cbIgnoreCase.Text = "Ignore Case";
            this.cbIgnoreCase.UseVisualStyleBackColor = true;
            this.cbIgnoreCase.CheckedChanged += new System.EventHandler(this.ControlBox_CheckedChange);
            this.cbIgnoreCase.MouseEnter += new System.EventHandler(this.Controls_MouseEnter);
            // 
            // paCheckBoxGroup
            // 
            this.paCheckBoxGroup.Location = new System.Drawing.Point(0, 42);
            this.paCheckBoxGroup.Name = "paCheckBoxGroup";
            this.paCheckBoxGroup.Size = new System.Drawing.Size(172, 0);
            this.paCheckBoxGroup.TabIndex = 3;
            // 
            // SearchPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.paCheckBoxGroup);
            this.Controls.Add(this.cbIgnoreCase);
            this.Controls.Add(this.tbSearch);
            this.Controls.Add(this.btSearch);
            this.DoubleBuffered = true;
            this.Margin = new System.Windows.Forms.Padding(0);
            this.MinimumSize = new System.Drawing.Size(172, 18);
            this.Name = "SearchPanel";
            this.Size = new System.Drawing.Size(172, 42);
            this.LocationChanged += new System.EventHandler(this.ucSearchPanel_LocationChanged);
            this.SizeChanged += new System.EventHandler(this.ucSearchPanel_SizeChanged);
            this.MouseEnter += new System.EventHandler(this.Controls_MouseEnter);
            this.ParentChanged += new System.EventHandler(this.SearchPanel_ParentChanged);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Button btSearch;
        private System.Windows.Forms.CheckBox cbIgnoreCase;
        private System.Windows.Forms.Panel paCheckBoxGroup;
        private EnhancedHintTextBox tbSearch;
        #endregion
    }
}
