using System.Drawing;
using System.Windows.Forms;

namespace GarroVik.UserControls.Utilities
{
    /// <summary>
    /// Drag cursor for the drag and drop lists: while a drag runs, the mouse shows an image of the
    /// dragged item instead of the system drag cursor.
    /// </summary>
    public static class CursorUtil
    {
        private static Cursor oDragCursor;

        /// <summary>
        /// Builds the drag cursor from the given area of the source control.
        /// </summary>
        /// <param name="oSource">The control the drag starts from</param>
        /// <param name="rItem">Area of the dragged item in client coordinates</param>
        public static void StartDragging(Control oSource, Rectangle rItem)
        {
            StopDragging();

            if (oSource.Width <= 0 || oSource.Height <= 0)
                return;

            using (Bitmap bmpSource = new Bitmap(oSource.Width, oSource.Height))
            {
                oSource.DrawToBitmap(bmpSource, new Rectangle(0, 0, oSource.Width, oSource.Height));

                Rectangle rClip = Rectangle.Intersect(rItem, new Rectangle(Point.Empty, bmpSource.Size));
                if (rClip.Width <= 0 || rClip.Height <= 0)
                    return;

                using (Bitmap bmpItem = bmpSource.Clone(rClip, bmpSource.PixelFormat))
                {
                    oDragCursor = new Cursor(bmpItem.GetHicon());
                }
            }
        }

        /// <summary>
        /// GiveFeedback handler: shows the drag cursor while one is set.
        /// </summary>
        public static void UpdateCursor(object sender, GiveFeedbackEventArgs e)
        {
            if (oDragCursor == null)
                return;

            e.UseDefaultCursors = false;
            Cursor.Current = oDragCursor;
        }

        /// <summary>
        /// Ends the drag: the system cursors are used again.
        /// </summary>
        public static void StopDragging()
        {
            if (oDragCursor != null)
            {
                oDragCursor.Dispose();
                oDragCursor = null;
            }
        }
    }
}
