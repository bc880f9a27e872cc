/*
 * Adds drag-and-drop to an owner-drawn list box, both to reorder items within one list and to move
 * or copy them between instances of this class. Pressing the left button records a start point,
 * and moving past the system drag size starts DoDragDrop with a DragItem that holds this list and
 * a snapshot of its selected items. On the target, OnDragEnter and OnDragOver check that payload
 * and track the hovered index. Depending on the mode, they either record an insertion line that
 * OnDrawItem paints or insert an empty-string placeholder item. OnDragDrop then inserts or appends
 * the items and resets the shared drag fields (previousItem, dummyItem, lastitem, drawLine,
 * Dragging), which OnDragLeave and OnLostFocus also clear.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters.Binary;
using GarroVik.UserControls.Utilities;

#pragma warning disable 1591

namespace GarroVik.UserControls2
{
    public class EnhancedListboxDD : ListBox
    {
        /// <summary>
        /// Payload stored in the drag data object under the format name
        /// typeof(DragItem).ToString(). It keeps the source list box so a drop target can tell a
        /// reorder of its own items from a transfer out of another list.
        /// </summary>
        private class DragItem
        {
            EnhancedListboxDD enhancedlistbox;
            ArrayList itemlist;

            public DragItem(EnhancedListboxDD listBox)
            {
                enhancedlistbox = listBox;
                itemlist = new ArrayList();
            }

            public EnhancedListboxDD ListBox
            {
                get
                {
                    return enhancedlistbox;
                }
            }

            public ArrayList DragItems
            {
                get
                {
                    return itemlist;
                }
            }
        }

        /// <summary>
        /// Index captured on the first DragEnter in the image modes and reused on later enters.
        /// Mouse down, mouse up, key up, mouse click and a cleared selection reset it to -1.
        /// </summary>
        private int dragActionIndex = -1;
        /// <summary>
        /// Rectangle for the insertion indicator, computed in OnDragOver and painted in OnDrawItem
        /// according to drawLine.
        /// </summary>
        private Rectangle drawRect = new Rectangle(0, 0, 0, 0);
        /// <summary>
        /// True when the cursor is below the last item, so OnDragDrop appends instead of inserting
        /// at the hovered index.
        /// </summary>
        private bool lastitem = false;
        /// <summary>
        /// When set, the next mouse move invalidates the whole control once and clears the flag.
        /// </summary>
        private bool invalidateGUI = false;
        /// <summary>
        /// Client point of the last left-button press, the origin for the drag-threshold test; it
        /// stays (-1, -1) until the first press.
        /// </summary>
        private Point oMousePos = new Point(-1, -1);
        /// <summary>
        /// Item hovered on the previous DragOver, compared with the current one so the control is
        /// invalidated only when the hover target changes.
        /// </summary>
        private object previousItem = null;
        /// <summary>
        /// Selects which indicator OnDrawItem paints: INNER draws the inside-colour line at
        /// drawRect, LAST draws the outside-colour line under the last item.
        /// </summary>
        private LineType drawLine = LineType.NONE;
        /// <summary>
        /// Placeholder empty-string item inserted in EmptySpaceImage mode; drop, drag leave and
        /// lost focus remove it.
        /// </summary>
        private object dummyItem = null;
        /// <summary>
        /// Brush for the text of items that are not the selected index; the finalizer disposes it.
        /// </summary>
        private SolidBrush brblack = new SolidBrush(Color.Black);

        /// <summary>
        /// A color used when drawing a line insertion indicator
        /// </summary>
        [Category("UserDefined Settings")]
        public Color LineColorInside { get; set; }

        /// <summary>
        /// A color used when drawing a line insertion indicator
        /// </summary>
        [Category("UserDefined Settings")]
        public Color LineArrowColorInside { get; set; }

        /// <summary>
        /// A color used when drawing a line insertion indicator
        /// </summary>
        [Category("UserDefined Settings")]
        public Color LineColorOutside { get; set; }

        /// <summary>
        /// A color used when drawing a line insertion indicator
        /// </summary>
        [Category("UserDefined Settings")]
        public Color LineArrowColorOutside { get; set; }

        /// <summary>
        /// The drag visualization mode
        /// </summary>
        [Category("UserDefined Settings")]
        public DragModeEnum DragModeVisualization { get; set; }

        /// <summary>
        /// Allow to drop on other ListBoxes
        /// </summary>
        [Category("UserDefined Settings")]
        public bool MultipleListBoxesDropSupport { get; set; }

        /// <summary>
        /// Allow to drag to other ListBoxes
        /// </summary>
        [Category("UserDefined Settings")]
        public bool MultipleListBoxesDragSupport { get; set; }

        /// <summary>
        ///  ATTENTION: All objects has to be marked as serializable!;
        /// </summary>
        [Category("UserDefined Settings"), Description("ATTENTION: All objects has to be marked as serializable!")]
        public bool UseDeepCopyOnMultipleListBoxDrop { get; set; }

        /// <summary>
        /// Disable reordering of items in the ListBox
        /// </summary>
        [Category("UserDefined Settings")]
        public bool DisableReorder { get; set; }

        /// <summary>
        /// Brushes and pen for the selected item, rebuilt by the HighlightColorFront and
        /// HighlightColorBack setters so the next paint uses the new colours.
        /// </summary>
        private SolidBrush brHighlightFront = new SolidBrush(Color.Black);
        private SolidBrush brHighlightBack = new SolidBrush(Color.White);
        private Pen penHighlightBack = new Pen(Color.White);
        private bool dragcopy = true;

        /// <summary>
        /// With the default true, a drop into another list leaves the originals in the source list;
        /// with false, each dropped object is also removed from the source list.
        /// </summary>
        [Category("UserDefined Settings")]
        public bool DragCopy
        {
            get
            {
                return dragcopy;
            }
            set
            {
                dragcopy = value;
            }
        }

        Color highlightColorFront = Color.Black;
        Color highlightColorBack = Color.White;

        [Category("UserDefined Settings")]
        public Color HighlightColorFront
        {
            get
            {
                return highlightColorFront;
            }
            set
            {
                highlightColorFront = value;
                // A new brush replaces the old one, so the colour change takes effect on the next
                // OnDrawItem.
                brHighlightFront = new SolidBrush(highlightColorFront);
            }
        }

        [Category("UserDefined Settings")]
        public Color HighlightColorBack
        {
            get
            {
                return highlightColorBack;
            }
            set
            {
                highlightColorBack = value;
                brHighlightBack = new SolidBrush(highlightColorBack);
                // The pen is rebuilt as well because OnDrawItem outlines the selected item with
                // it.
                penHighlightBack = new Pen(brHighlightBack);
            }
        }

        /// <summary>
        /// Indicates wheter or not a dragging operation is in progress
        /// </summary>        
        private bool Dragging { get; set; }

        /// <summary>
        /// Initializes a new instance of EnhancedListboxDD
        /// </summary>
        public EnhancedListboxDD()
            : base()
        {
            // Double buffering reduces flicker from the frequent Invalidate and Refresh calls made
            // during a drag.
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            DoubleBuffered = true;
            ResizeRedraw = true;

            // Set drag mode visualization
            DragModeVisualization = DragModeEnum.LineIndicator;

            // Enable the drag and drop controls
            AllowDrop = true;
            // Drops from other instances are accepted by default, while
            // MultipleListBoxesDragSupport keeps its default of false.
            MultipleListBoxesDropSupport = true;

            // Set defaults
            LineColorInside = Color.Blue;
            LineArrowColorInside = Color.Red;
            LineColorOutside = Color.Red;
            LineArrowColorOutside = Color.Blue;

            // Use custom drawing
            DrawMode = DrawMode.OwnerDrawVariable;

            // Drag feedback is routed to CursorUtil.UpdateCursor for every drag that starts from
            // this control.
            GiveFeedback += new GiveFeedbackEventHandler(CursorUtil.UpdateCursor);
        }

        /// <summary>
        /// Releases the black item-text brush when the control is finalized.
        /// </summary>
        ~EnhancedListboxDD()
        {
            brblack.Dispose();
        }

        /// <summary>
        /// Copies an object by serializing it with BinaryFormatter into a memory stream, rewinding
        /// the stream and deserializing it. An exception during serialization propagates to the
        /// caller; one during deserialization is swallowed and default(T) is returned, which is
        /// null for reference types.
        /// </summary>
        public static T CloneDeepCopy<T>(T o)
        {
            T obj = default;
            using (var ms = new MemoryStream())
            {
                var formatter = new BinaryFormatter();
                formatter.Serialize(ms, o);
                ms.Position = 0;
                try
                {
                    obj = (T)formatter.Deserialize(ms);
                }
                catch (Exception)
                {
                    // ignore
                }
            }
            return obj;
        }

        // Overridden event handlers ------------------------
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            // A bound DataSource whose list is empty has nothing to draw.
            if (DataSource != null && DataManager.List.Count == 0)
                return;

            // Skips calls whose index lies outside the current item list, including -1.
            if (e.Index < 0 || Items.Count <= 0 || e.Index >= Items.Count)
                return;

            // The drawing height is forced to Font.Height, matching the height OnMeasureItem
            // assigns to every item.
            Rectangle rBounds = new Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, Font.Height);

            // Only the item at SelectedIndex is highlighted, with an outline in the back colour
            // and text in the front colour; other selected items in a multi-select list are drawn
            // plainly.
            if (SelectedIndex == e.Index)
            {
                e.Graphics.DrawRectangle(penHighlightBack, rBounds);
                e.Graphics.DrawString(Items[e.Index].ToString(), Font, brHighlightFront, rBounds);
            }
            else
            {
                e.Graphics.DrawString(Items[e.Index].ToString(), Font, brblack, rBounds);
            }

            // Draw line indicator if required
            if (drawLine == LineType.INNER)
            {
                // The indicator is drawn again for every item drawn, so after an invalidation it
                // ends up on top of the repainted rows.
                DrawInsertionLine(drawRect);
            }
            else if (drawLine == LineType.LAST)
            {
                DrawInsertionLine(drawRect, InsertionMode.Before);
            }

            base.OnDrawItem(e);
        }

        protected override void OnMeasureItem(MeasureItemEventArgs e)
        {
            base.OnMeasureItem(e);

            // Every item gets the same height, the font height, and the full control width.
            e.ItemHeight = Font.Height;

            // set the width to the width of the listbox
            e.ItemWidth = Width;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            try
            {
                // A drag can only start with the left button held and at least one item selected.
                if (e.Button == MouseButtons.Left && SelectedItems.Count != 0)
                {
                    // For example, with a 4x4 drag size and a press at (10,10), the zone spans x
                    // 8–11; moving to (12,10) lies outside it and the drag starts.
                    if (IsOutsideDragZone(e.Location, new Point(oMousePos.X, oMousePos.Y)) == true)
                    {
                        // DoDragDrop returns only after the drop completes or is cancelled;
                        // targets in this class set the effect to Move.
                        this.DoDragDrop(GetDataForDragDrop(), DragDropEffects.All);

                        // Determine the item in the listbox where the mouse cursor is at
                        int index = IndexFromPoint(e.X, e.Y);

                        if (DragModeVisualization == DragModeEnum.LineIndicatorImage || DragModeVisualization == DragModeEnum.EmptySpaceImage)
                        {
                            if (index >= 0)
                            {
                                Rectangle itemRect = GetItemRectangle(index);
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {

            }

            // The deferred invalidation runs after any drag has finished, because DoDragDrop does
            // not return until then.
            if (invalidateGUI)
            {
                Invalidate();
                invalidateGUI = false;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                // Stores the press point as the drag origin and forgets any index captured by an
                // earlier drag.
                oMousePos = new Point(e.X, e.Y);
                dragActionIndex = -1;
            }

            base.OnMouseDown(e);

            // Repaints at once so the new selection highlight appears without waiting for a queued
            // paint.
            this.Refresh();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            dragActionIndex = -1;

            base.OnMouseUp(e);
        }

        protected override void OnDragEnter(DragEventArgs drgevent)
        {
            Point dragpoint = new Point(drgevent.X, drgevent.Y);

            // OnDrapEnter not required
            if (!MultipleListBoxesDragSupport && DisableReorder) return;

            // Rejects data that lacks a DragItem, has no source list box or carries no items,
            // showing the None effect.
            if (!drgevent.Data.GetDataPresent(typeof(DragItem).ToString()) || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).ListBox == null || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).DragItems.Count == 0)
            {
                drgevent.Effect = DragDropEffects.None;
                return;
            }

            DragItem ddItem = ((DragItem)drgevent.Data.GetData(typeof(DragItem).ToString()));

            // Show the current mouse drag effect
            drgevent.Effect = DragDropEffects.Move;

            // Determine the item in the listbox where the mouse cursor is at
            Point clientpoint = PointToClient(dragpoint);
            int index = IndexFromPoint(clientpoint.X, clientpoint.Y);

            // For a drag that started in this same list and hovers below the top row, the index
            // becomes the position of the first dragged item rather than the row under the cursor.
            if (index > 0 && ddItem.ListBox == this && Items.Contains(ddItem.DragItems[0]))
            {
                index = Items.IndexOf(((DragItem)drgevent.Data.GetData(typeof(DragItem).ToString())).DragItems[0]);
            }

            // OnDragDrop only transfers items while this flag is set, so a drop without a
            // preceding DragEnter changes nothing.
            Dragging = true;

            if (index >= 0 && index < Items.Count)
            {
                if (DragModeVisualization == DragModeEnum.LineIndicatorImage || DragModeVisualization == DragModeEnum.EmptySpaceImage)
                {
                    if (index >= 0)
                    {
                        // The first entry stores the index; later entries reuse the stored value
                        // while it is still within the item range.
                        if (dragActionIndex == -1)
                        {
                            // First time we touch an item within the listbox at that special point
                            // so lets store the current index
                            dragActionIndex = index;
                        }
                        else if (dragActionIndex > -1 && dragActionIndex < Items.Count)
                        {
                            // second time the mousecursor is within the bounds of the listbox
                            // so the index is allways calculated wrongly, so we have to use the stored index

                            // we have to use the stored index
                            index = dragActionIndex;
                        }

                        Rectangle itemRect = GetItemRectangle(index);

                        // If this is a sepcial drop target, lets create an icon for it
                        if (ddItem.ListBox == this)
                        {
                            // The hovered item's rectangle, shifted 2 pixels right and 1 down,
                            // goes to CursorUtil.StartDragging, but only when the drag started in
                            // this list.
                            CursorUtil.StartDragging(this, new Rectangle(itemRect.X + 2, itemRect.Y + 1, itemRect.Width, itemRect.Height));
                        }
                    }
                }
            }

            this.Refresh();

            base.OnDragEnter(drgevent);
        }

        protected override void OnDragOver(DragEventArgs drgevent)
        {
            // With reordering disabled and foreign drops refused, the handler returns early and
            // the effect stays as DragEnter set it.
            if (DisableReorder && !MultipleListBoxesDropSupport)
                return;

            if (!drgevent.Data.GetDataPresent(typeof(DragItem).ToString()) || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).ListBox == null || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).DragItems.Count == 0)
            {
                drgevent.Effect = DragDropEffects.None;
                return;
            }

            // Drag event coordinates are screen-based and must be mapped to client coordinates
            // before IndexFromPoint.
            Point clientpoint = PointToClient(new Point(drgevent.X, drgevent.Y));
            int index = IndexFromPoint(clientpoint.X, clientpoint.Y);

            // make sure that the drag target is somewhere
            // in the client bounds and not outside of the list box
            if (index < 0 || index >= Items.Count)
                return;

            // When the point maps to the last index but lies outside that item's rectangle, index
            // becomes -1, which the next block treats as a drop after the end.
            if (index >= Items.Count - 1 && DrawMode == DrawMode.OwnerDrawVariable)
            {
                // it is the last item and at this point we need to bounds check, because somehow the .NET Framework calculates a wrong index dependent on the sizes of the items
                if (!GetItemRectangle(index).Contains(clientpoint))
                {
                    // show empty space at the end
                    index = -1;
                }
            }

            if (Items.Count > 0)
            {
                // After the end, the previous hover is cleared. Line modes then mark the last
                // item's rectangle for a LAST line, and the empty-space mode removes the
                // placeholder. Setting lastitem makes the drop append.
                if (index < 0)
                {
                    drgevent.Effect = DragDropEffects.Move;

                    if (previousItem != null)
                    {
                        previousItem = null;
                        Invalidate();
                    }

                    if (DragModeVisualization == DragModeEnum.LineIndicator || DragModeVisualization == DragModeEnum.LineIndicatorImage)
                    {
                        Rectangle itemRect = GetItemRectangle(Items.Count - 1);
                        drawRect = itemRect;
                        drawLine = LineType.LAST;
                    }
                    else
                    {
                        if (dummyItem != null)
                            Items.Remove(dummyItem);
                        dummyItem = null;
                    }
                    lastitem = true;
                    base.OnDragOver(drgevent);

                    return;
                }

                object currentItem = Items[index];

                // The unbound list invalidates on the first hover and on every change of hovered
                // item; a bound list invalidates only on a change away from a non-null previous
                // item.
                if ((previousItem != null && previousItem != currentItem) ||
                        previousItem == null)
                {
                    if (DataSource == null ||
                        (DataSource != null && previousItem != null && previousItem != currentItem))
                    {
                        Invalidate();
                    }
                }
                // assign the new current item as previous item for next loop run.
                previousItem = currentItem;
                lastitem = false;

                if (DragModeVisualization == DragModeEnum.LineIndicator || DragModeVisualization == DragModeEnum.LineIndicatorImage)
                {
                    Rectangle itemRect = GetItemRectangle(index);

                    // Only X, Y and Width of this rectangle are used by DrawInsertionLine, so the
                    // line runs along the hovered item's top edge. For a 200-pixel-wide control
                    // and an item at y=30, it spans 196 pixels at y=30.
                    drawRect = new Rectangle(itemRect.X, itemRect.Y, this.Bounds.Width - 4, this.Bounds.Height - 4);
                    drawLine = LineType.INNER;
                }
                else
                {
                    // try to insert the empty space at the drag point
                    if (dummyItem == null)
                    {
                        // An empty string inserted at the hovered index pushes the later items
                        // down to open a visible gap; when the hover index changes, the
                        // placeholder is removed and reinserted there.
                        Items.Insert(index, "");
                    }
                    else if (index >= 0 && Items.IndexOf(dummyItem) != index)
                    {
                        Items.Remove(dummyItem);
                        Items.Insert(index, "");
                    }
                    // The placeholder's reference is kept so later moves and the cleanup can
                    // remove it.
                    dummyItem = Items[index];
                }
            }

            drgevent.Effect = DragDropEffects.Move;
            base.OnDragOver(drgevent);
        }

        /// <summary>
        /// Draws directly with CreateGraphics outside the paint cycle, so the next repaint erases
        /// it. In Before mode, the 2-pixel line runs along the rectangle's bottom edge; otherwise
        /// it runs along its top edge. Each end gets a 5-pixel triangle pointing inward in the
        /// outside colours. For Y=45 and Height=15, the line lies at y=60 and the left arrow at
        /// (X,55), (X+5,60), (X,65).
        /// </summary>
        private void DrawInsertionLine(Rectangle itemRect, InsertionMode mode)
        {
            using (Graphics g = CreateGraphics())
            {
                if (mode == InsertionMode.Before)
                {
                    g.DrawLine(new Pen(LineColorOutside, 2),
                        new Point(itemRect.X, itemRect.Y + itemRect.Height),
                        new Point((itemRect.X) + this.Bounds.Width, itemRect.Y + itemRect.Height));

                    g.FillPolygon(new SolidBrush(LineArrowColorOutside),
                        new Point[]{new Point(itemRect.X, itemRect.Y + itemRect.Height - 5),
                        new Point(itemRect.X + 5, itemRect.Y + itemRect.Height),
                        new Point(itemRect.X, itemRect.Y + itemRect.Height + 5)});

                    g.FillPolygon(new SolidBrush(LineArrowColorOutside),
                        new Point[]{new Point(this.Bounds.Width - 4, itemRect.Y + itemRect.Height - 5),
                        new Point(this.Bounds.Width - 9, itemRect.Y + itemRect.Height),
                        new Point(this.Bounds.Width - 4, itemRect.Y + itemRect.Height + 5) });                    
                }
                else
                {
                    g.DrawLine(new Pen(LineColorOutside, 2),
                        new Point(itemRect.X, itemRect.Y),
                        new Point(itemRect.X + this.Bounds.Width, itemRect.Y));

                    g.FillPolygon(new SolidBrush(LineArrowColorOutside),
                        new Point[]{new Point(itemRect.X, itemRect.Y - 5),
                        new Point(itemRect.X + 5, itemRect.Y),
                        new Point(itemRect.X, itemRect.Y + 5) });

                    g.FillPolygon(new SolidBrush(LineArrowColorOutside),
                        new Point[]{new Point(this.Bounds.Width - 4, itemRect.Y - 5),
                        new Point(this.Bounds.Width - 9, itemRect.Y),
                        new Point(this.Bounds.Width - 4, itemRect.Y+5)});
                }
            }
        }

        /// <summary>
        /// Uses only X, Y and Width of the rectangle; its height is ignored.
        /// </summary>
        private void DrawInsertionLine(Rectangle itemRect)
        {
            DrawInsertionLine(itemRect.X, itemRect.Y, itemRect.Width);
        }

        /// <summary>
        /// Draws a 1-pixel line in LineColorInside, with a 4-pixel triangle in LineArrowColorInside
        /// at each end pointing inward. For x1=0 and width=196, the line spans 0–195 and the right
        /// arrow is (196,y-2), (192,y), (196,y+2).
        /// </summary>
        private void DrawInsertionLine(int x1, int y, int width)
        {
            using (Graphics g = this.CreateGraphics())
            {
                var x2 = x1 + width;
                var arrowWidth = 4;
                var arrow1Points = new Point[]
                {
                    new Point(x1, y - arrowWidth / 2),
                    new Point(x1 + arrowWidth, y),
                    new Point(x1, y + arrowWidth / 2)
                };
                var arrow2Points = new Point[]
                {
                    new Point(x2, y - arrowWidth / 2),
                    new Point(x2 - arrowWidth, y),
                    new Point(x2, y + arrowWidth / 2) }
                ;

                using (Pen p = new Pen(this.LineColorInside))
                {
                    g.DrawLine(p, x1, y, x2 - 1, y);
                }

                using (Brush b = new SolidBrush(this.LineArrowColorInside))
                {
                    g.FillPolygon(b, arrow1Points);
                    g.FillPolygon(b, arrow2Points);
                }
            }
        }

        protected override void OnDragDrop(DragEventArgs drgevent)
        {
            // The same payload check as in DragEnter; an invalid drop is ignored.
            if (!drgevent.Data.GetDataPresent(typeof(DragItem).ToString()) || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).ListBox == null || ((DragItem)(drgevent.Data.GetData(typeof(DragItem).ToString()))).DragItems.Count == 0)
            {
                return;
            }

            DragItem ddItem = ((DragItem)drgevent.Data.GetData(typeof(DragItem).ToString()));

            // MOVE-SUPPORT:
            if (DisableReorder && this == ddItem.ListBox)
            {
                // Dropping onto the source list with reordering disabled only invalidates the
                // first item's rectangle and returns without moving anything.
                Invalidate(0, InsertionMode.Current);
                // Do nothing since this listbox doesn't support reorders
                return;
            }

            // COPY-SUPPORT:
            SelectionMode previossSelectionModeTemp = SelectionMode;
            // The finally block restores the selection mode, clears the drag flag and line, and
            // stops the cursor helper even if an insertion throws.
            try
            {
                Point cp = PointToClient(new Point(drgevent.X, drgevent.Y));
                int index = IndexFromPoint(cp.X, cp.Y);

                if (Dragging)
                {
                    // A foreign drop appends each item when the cursor was past the end or the
                    // index is out of range, and otherwise inserts it at the hovered index,
                    // deep-copied when UseDeepCopyOnMultipleListBoxDrop is set.
                    if (MultipleListBoxesDropSupport && this != ddItem.ListBox)
                    {
                        int tempindex = index;
                        foreach (object o in ddItem.DragItems)
                        {
                            if (lastitem || tempindex < 0 || tempindex >= Items.Count)
                            {
                                // The deep copy is applied on both the append and insert
                                // paths. A BinaryFormatter copy needs every dropped object to be
                                // [Serializable].
                                Items.Add(UseDeepCopyOnMultipleListBoxDrop ? CloneDeepCopy(o) : o);
                            }
                            else
                            {
                                Items.Insert(tempindex, UseDeepCopyOnMultipleListBoxDrop ? CloneDeepCopy(o) : o);
                            }

                            // Moves rather than copies by removing the original object from the
                            // source list.
                            if (!DragCopy)
                                ddItem.ListBox.Items.Remove(o);
                        }

                    }
                    else if (this == ddItem.ListBox)
                    {// move support
                        // The selection is copied to an array first because removing and
                        // reinserting items changes SelectedItems during the loop.
                        int tempindex = index;

                        object selectedItem = SelectedItem;
                        object[] selectedItems = new object[SelectedItems.Count];
                        SelectedItems.CopyTo(selectedItems, 0);                        

                        foreach (object o in selectedItems)
                        {
                            // The old index is taken before removal because it decides whether the
                            // target index shifts.
                            int oldindex = Items.IndexOf(o);
                            Items.Remove(o);

                            // After removal, the item is appended past the end, put at the front
                            // for an index of 0 or below (including -1), and otherwise inserted at
                            // the target index.
                            if (lastitem || tempindex > Items.Count)
                            {
                                Items.Add(o);
                            }
                            else if (tempindex <= 0)
                            {
                                Items.Insert(0, o);
                            }
                            else if (tempindex == Items.Count + 1)
                            {
                                Items.Add(o);
                            }
                            else
                            {
                                // An item that came from above the target has shifted the later
                                // items up by one. For example, in A,B,C,D, dragging A onto C
                                // (index 2) removes A, then inserts it at 1, giving B,A,C,D.
                                if (oldindex < tempindex)
                                {
                                    Items.Insert(tempindex - 1, o);
                                }
                                else
                                {
                                    Items.Insert(tempindex, o);
                                }
                            }
                        }

                        // Restores the previously selected item after its position changed.
                        SelectedItem = selectedItem;
                    }
                }
            }
            finally
            {
                SelectionMode = previossSelectionModeTemp;
                Dragging = false;
                drawLine = LineType.NONE;
                CursorUtil.StopDragging();
            }

            if (previousItem != null)
                previousItem = null;

            // The placeholder is removed only after the items have been inserted.
            if (dummyItem != null)
            {
                Items.Remove(dummyItem);
                dummyItem = null;
            }

            // Invalidate and Refresh force an immediate full repaint that erases the indicator
            // lines drawn outside the paint cycle.
            Invalidate();
            this.Refresh();

            // cleanup
            Invalidate(0, InsertionMode.Current);

            base.OnDragDrop(drgevent);
        }

        /// <summary>
        /// Losing focus clears the same drag state as leaving the control, without forcing a
        /// repaint.
        /// </summary>
        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);

            if (dummyItem != null)
            {
                Items.Remove(dummyItem);
                dummyItem = null;
            }
            previousItem = null;
            Dragging = false;
            drawLine = LineType.NONE;
            CursorUtil.StopDragging();
        }

        protected override void OnDragLeave(EventArgs e)
        {
            // Leaving the control removes the placeholder, clears all hover and line state, and
            // refreshes to erase the drawn indicators.
            base.OnDragLeave(e);

            if (dummyItem != null)
            {
                Items.Remove(dummyItem);
                dummyItem = null;
            }
            previousItem = null;
            Dragging = false;
            drawLine = LineType.NONE;
            CursorUtil.StopDragging();

            Refresh();
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            // A cleared selection also discards the index captured by an earlier drag.
            if (this.SelectedIndex == -1 || SelectedItem == null)
            {
                dragActionIndex = -1;
                Refresh();
            }

            base.OnSelectedIndexChanged(e);
        }

        /// <summary>
        /// Not calling the base method means handlers attached to this control's Click event are
        /// not raised.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            // A key release ends any pending drag bookkeeping and repaints.
            dragActionIndex = -1;
            Refresh();

            base.OnKeyUp(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // A completed click resets the captured drag index and repaints.
            dragActionIndex = -1;
            Refresh();

            base.OnMouseClick(e);
        }

        /// <summary>
        /// Used to invalidate the correct region. This function helps to avoid flicker.
        /// </summary>
        protected void Invalidate(int index, InsertionMode mode)
        {
            // Repaints only the affected item region instead of the whole control; in After mode
            // the next item's rectangle is added when one exists.
            if (index >= 0 && index <= Items.Count)
            {
                Rectangle rect = GetItemRectangle(index);
                if (mode == InsertionMode.Before && index >= 0)
                {
                    rect = Rectangle.Union(rect, GetItemRectangle(index));
                }
                else if (mode == InsertionMode.Before && index > 0)
                {
                    rect = Rectangle.Union(rect, GetItemRectangle(index - 1));
                }
                else if (mode == InsertionMode.After && index < Items.Count - 1)
                {
                    rect = Rectangle.Union(rect, GetItemRectangle(index + 1));
                }
                Invalidate(rect);
            }
        }

        private bool IsOutsideDragZone(Point location, Point origin)
        {
            int dragWidth = SystemInformation.DragSize.Width;
            int dragHeight = SystemInformation.DragSize.Height;

            // The zone is a DragSize rectangle centred on the press point; staying inside it
            // counts as a click rather than a drag.
            Rectangle dragRect = new Rectangle(origin.X - (dragWidth / 2), origin.Y - (dragHeight / 2), dragWidth, dragHeight);

            return !dragRect.Contains(location);
        }

        private DragItem GetDataForDragDrop()
        {
            // Builds the payload with this list as source and a copy of the current selection, so
            // later selection changes do not alter what is dragged.
            DragItem ddItem = new DragItem(this);
            foreach (object o in SelectedItems)
            {
                ddItem.DragItems.Add(o);
            }

            return ddItem;
        }

        /// <summary>
        /// LineIndicator draws lines only; LineIndicatorImage draws lines and also calls
        /// CursorUtil.StartDragging on DragEnter; EmptySpaceImage inserts a placeholder item and
        /// calls CursorUtil.StartDragging.
        /// </summary>
        public enum DragModeEnum
        {
            LineIndicator = 0,

            LineIndicatorImage = 1,

            EmptySpaceImage = 2
        }

        protected enum InsertionMode
        {
            Current = 0,
            Before = 1,
            After = 2
        }

        /// <summary>
        /// NONE draws nothing, INNER marks a row inside the list, and LAST marks the position after
        /// the final item.
        /// </summary>
        private enum LineType
        {
            NONE = 0,
            INNER = 1,
            LAST = 2
        }

        /// <summary>
        /// Hides ListBox.Items, so all code in this class works on DataManager.List when a
        /// DataSource is bound and on the ordinary item collection otherwise.
        /// </summary>
        public System.Collections.IList Items
        {
            get
            {
                if (DataSource == null)
                    return base.Items; // Items for normal list
                else
                    return DataManager.List; // Items for list in Datasource
            }
        }
    }
}

#pragma warning restore 1591
