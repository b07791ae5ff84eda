/*
 * Keeps a separate window, which hosts the WebBrowser, sized and placed exactly over a placement
 * element inside another window. The constructor records the element and listens for the
 * containing window's moves and the element's resizes. It shows itself as an owned window once
 * that window is visible. Each of those events runs OnSizeLocationChanged, which converts the
 * element's position and size from device-independent units to pixels, maps the position to the
 * screen with ClientToScreen and moves this window there with MoveWindow. Closing the overlay also
 * closes the owner, and loaded pages get their context menu suppressed.
 */
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Navigation;
using System;
using System.Windows.Threading;
using System.ComponentModel;

namespace DranoNia.AutoUpdate.View
{
    #region WebBrowserOverlay

    public partial class WebBrowserOverlay : Window
    {
        #region Members

        /// <summary>
        /// Element whose on-screen rectangle this window covers; it is read on every repositioning.
        /// </summary>
        FrameworkElement m_placementTarget;

        #endregion


        #region Properties

        public WebBrowser WebBrowser
        {
            get { return wbReleaseNotes; }
        }

        #endregion

        // Constructor
        public WebBrowserOverlay(FrameworkElement placementTarget)
        {
            InitializeComponent();

            m_placementTarget = placementTarget;

            // Both the containing window's moves and the target's resizes lead to repositioning.
            Window owner = Window.GetWindow(placementTarget);
            owner.LocationChanged += Owner_LocationChanged;
            m_placementTarget.SizeChanged += PlacementTarget_SizeChanged;
            if (owner.IsVisible)
            {
                Owner = owner;
                Show();
            }
            else
            {
                // While the owner is hidden, setting Owner and showing are put off until it
                // becomes visible.
                owner.IsVisibleChanged += Owner_IsVisibleChanged;
            }
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // Calling the base first lets Closing handlers set Cancel before it is checked below.
            base.OnClosing(e);

            if (!e.Cancel)
            {
                //delay closing of the owner window, because closing a window forcibly clears the focus, see http://wpf.codeplex.com/workitem/6971
                this.Dispatcher.BeginInvoke(new Action(() => Owner.Close()));
            }
        }

        private void PlacementTarget_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            OnSizeLocationChanged();
        }

        private void Owner_LocationChanged(object sender, EventArgs e)
        {
            OnSizeLocationChanged();
        }

        private void Owner_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Hiding also raises this event, so only the change to visible is acted on.
            if (((Window)sender).IsVisible)
            {
                Owner = (Window)sender;
                Show();
                // Sizes and moves seen while the owner was hidden were skipped, so the overlay is placed now.
                OnSizeLocationChanged();
            }
        }

        private void wbReleaseNotes_LoadCompleted(object sender, NavigationEventArgs e)
        {
            try
            {
                dynamic doc = wbReleaseNotes.Document;
                if ((doc != null) && !Convert.IsDBNull(doc))
                {
                    // Returning false from the document's oncontextmenu handler stops the
                    // browser's own context menu.
                    Func<bool> disableContextMenu = delegate { return false; };
                    doc.oncontextmenu += disableContextMenu;
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
        }

        /// <summary>
        /// Two sequential ints, matching the layout user32 expects for a POINT passed by reference.
        /// </summary>
        public struct W32POINT
        {
            public W32POINT(int x, int y)
            {
                X = x;
                Y = y;
            }

            public W32POINT(Point pt)
            {
                // Convert.ToInt32 rounds to nearest with ties to even, so 10.5 becomes 10 and 11.5
                // becomes 12.
                X = Convert.ToInt32(pt.X);
                Y = Convert.ToInt32(pt.Y);
            }

            public int X;
            public int Y;
        }

        [DllImport("user32.dll", EntryPoint = "ClientToScreen")]
        internal static extern bool ClientToScreen(IntPtr hWnd, ref W32POINT lpPoint);

        [DllImport("user32.dll", EntryPoint = "MoveWindow")]
        internal static extern bool MoveWindow(IntPtr hWnd, int X, int Y, int nWidth, int nHeight, bool bRepaint);

        private void OnSizeLocationChanged()
        {
            try
            {
                // Until the owner is visible and set, and this window is shown, there is nothing to place.
                if (Owner == null || PresentationSource.FromVisual(this) == null)
                    return;

                // Get translation points
                var topLeft = m_placementTarget.TranslatePoint(new Point(), Owner);
                // Despite its name, this holds the target's width and height, which are later
                // passed to MoveWindow as the size.
                var bottomRight = new Point(m_placementTarget.ActualWidth, m_placementTarget.ActualHeight);

                // Convert logical point to physical point 
                var src = (HwndSource)HwndSource.FromVisual(Owner);
                var m = src.CompositionTarget;
                // At 144 DPI the factor is 1.5, so a 200 by 100 unit target at (10, 20) becomes
                // 300 by 150 pixels at (15, 30).
                topLeft = m.TransformToDevice.Transform(topLeft);
                bottomRight = m.TransformToDevice.Transform(bottomRight);

                // Translate again top left point from m_placementTarget coordinates into screen coordinates
                var screenTopLeft = new W32POINT(topLeft);
                // Maps the point in place, through the ref argument, from the owner's client area
                // to screen coordinates.
                ClientToScreen(src.Handle, ref screenTopLeft);

                // Move and resize overlay window
                var screenBottomRight = new W32POINT(bottomRight);
                // The overlay's own handle is moved, and the last argument asks for a repaint
                // after the move.
                MoveWindow(((HwndSource)PresentationSource.FromVisual(this)).Handle, screenTopLeft.X, screenTopLeft.Y, screenBottomRight.X, screenBottomRight.Y, true);
            }
            catch (Exception ex)
            {
                throw (ex);
            }
        }
    }

    #endregion
}
