/*
 * A DataGridView that hosts a SearchPanel and a small button near its top-right corner, and
 * filters rows by hiding those that don't match a search. The design properties pass straight
 * through to the SearchPanel. The constructor wires the panel's StartSearch and RemoveSearch
 * events to SearchInput and RemoveSearch. Each added or renamed column with a header is passed to
 * the panel's AddCheckBox, and the button's LocationChanged handler snaps it back to its computed
 * spot.
 */
using GarroVik.UserControls2;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarroVik.UserControls2
{
    public partial class EnhancedSearchDataGridView : DataGridView
    {
        #region design

        [Description("Show column selection"), Category("SpezialSetting"), DefaultValue(true), Browsable(true)]
        public bool _ShowColumnSelection
        {
            get => SearchPanel._ShowColumnSelection;
            set => SearchPanel._ShowColumnSelection = value;
        }

        [Description("Choose Column"), Category("SpezialSetting"), DefaultValue(-1), Browsable(true)]
        public int _ChoosenColumn
        {
            get => SearchPanel._ChoosenColumn;
            set
            {
                // The range check runs only while column selection is hidden: with 5 columns, 0 or
                // 6 throws and 1 to 5 pass. While selection is shown, any value, -1 included, goes
                // through.
                if (!SearchPanel._ShowColumnSelection)
                {
                    if (value < 1 || value > ColumnCount)
                    {
                        throw new Exception("Choosen column have to be between 1 and " + ColumnCount);
                    }
                }
                SearchPanel._ChoosenColumn = value;
            }
        }

        [Description("Active instant search"), Category("SpezialSetting"), DefaultValue(false), Browsable(true)]
        public bool _InstantSearch
        {
            get => SearchPanel._InstantSearch;
            set => SearchPanel._InstantSearch = value;
        }

        [Description("Animation speed (in pixl/10ms)"), Category("SpezialSetting"), DefaultValue(1), Browsable(true)]
        public int _AnimationSpeed
        {
            get => SearchPanel._AnimationSpeed;
            set => SearchPanel._AnimationSpeed = value;
        }

        [Description("Time to hide the search after leaving it (in ms)"), Category("SpezialSetting"), DefaultValue(500), Browsable(true)]
        public int _ShowTimeAfterLeave
        {
            get => SearchPanel._ShowTimeAfterLeave;
            set => SearchPanel._ShowTimeAfterLeave = value;
        }

        [Description("Background color of the search panel"), Category("SpezialSetting"), Browsable(true)]
        public Color _SearchBackgroundColor
        {
            get => SearchPanel._SearchBackgroundColor;
            set => SearchPanel._SearchBackgroundColor = value;
        }
        #endregion



        public EnhancedSearchDataGridView()
        {
            InitializeComponent();
            // X is the grid width minus the vertical scrollbar, the button and a 5 pixel gap. For
            // example, width 400, scrollbar 17 and button 22 give 356.
            btShowHiddenPanel.Location = new Point(Size.Width - VerticalScrollBar.Size.Width - btShowHiddenPanel.Size.Width - 5, 0);
            SearchPanel.StartSearch += SearchInput;
            SearchPanel.RemoveSearch += RemoveSearch;

            // Same rule for the 172-pixel panel, set one pixel down. With the numbers above, X is
            // 400 - 17 - 172 - 5 = 206.
            SearchPanel.Location = new Point(Width - VerticalScrollBar.Width - SearchPanel.Width - 5, 1);
            Controls.Add(btShowHiddenPanel);
            Controls.Add(SearchPanel);
            // The panel and button share the corner, so the panel is raised to draw over the
            // button.
            SearchPanel.BringToFront();
        }

        private void ShowHiddenPanel_Click(object sender, EventArgs e)
        {
            SearchPanel.ShowSearchBox();
        }

        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            base.OnColumnAdded(e);
            // Columns with empty header text are not passed to AddCheckBox.
            if (e.Column.HeaderText != "")
            {
                SearchPanel.AddCheckBox(e.Column.HeaderText, e.Column.Name);
            }
        }

        protected override void OnColumnNameChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnNameChanged(e);
            if (e.Column.HeaderText != "")
            {
                SearchPanel.AddCheckBox(e.Column.HeaderText, e.Column.Name);
            }
        }

        private void SearchInput(string sSearchText, bool bIgnoreCase, List<string> liColumnsToSearch)
        {
            DataGridViewRowCollection rows = Rows;
            // The grid won't hide the row that holds the current cell, so the current cell is
            // cleared before any row is hidden.
            CurrentCell = null;

            if (bIgnoreCase)
            {
                // Lowering both the search text and each cell value makes Contains compare without
                // regard to case.
                sSearchText = sSearchText.ToLower();
            }

            string sValue;
            for (int i = 0; i < rows.Count; i++)
            {
                // The new-row placeholder is skipped and keeps its visibility.
                if (rows[i].IsNewRow)
                {
                    continue;
                }
                DataGridViewCellCollection dataGridViewCellCollection = rows[i].Cells;
                // Each row starts hidden and is shown if any non-null cell in a selected column
                // contains the text. For example, searching "ab" in ["Name"] shows a row whose
                // Name is "Cabin", but hides one where only City holds "ab".
                rows[i].Visible = false;
                for (int j = 0; j < dataGridViewCellCollection.Count; j++)
                {
                    DataGridViewCell cell = dataGridViewCellCollection[j];
                    if (cell.Value != null)
                    {
                        sValue = cell.Value.ToString();
                        if (bIgnoreCase)
                        {
                            sValue = sValue.ToLower();
                        }

                        if (liColumnsToSearch.Contains(cell.OwningColumn.Name))
                        {
                            if (sValue.Contains(sSearchText))
                            {
                                rows[i].Visible = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Every row is made visible again, undoing any earlier filter.
        /// </summary>
        private void RemoveSearch()
        {
            foreach (DataGridViewRow row in Rows)
            {
                row.Visible = true;
            }
        }

        private void btShowHiddenPanel_LocationChanged(object sender, EventArgs e)
        {
            // Location is set only when it differs, so the set inside can't retrigger this handler
            // without end.
            if (btShowHiddenPanel.Location != new Point(Size.Width - VerticalScrollBar.Size.Width - btShowHiddenPanel.Size.Width - 5, 0))
            {
                btShowHiddenPanel.Location = new Point(Size.Width - VerticalScrollBar.Size.Width - btShowHiddenPanel.Size.Width - 5, 0);
            }
        }
    }
}
