/*
 * Base window for the updater's notification popups: it attaches itself to the controller's
 * window, picks three theme brushes from the controller's product application, and slides in and
 * out at the right edge of the work area. Loading triggers Window_Loaded, which places the window
 * just past the right edge at the bottom and slides it in. A subclass ends its popup by writing
 * its outcome into Result and calling Done, which slides the window out and closes it when that
 * animation completes. Callers read Result once the window has closed.
 */
using DranoNia.AutoUpdate.Controller;
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace DranoNia.AutoUpdate.View
{
    public class PopUp : Window
    {
        #region Private Fields

        /// <summary>
        /// Set once in the constructor; subclasses reach it through Controller for logging and for
        /// their actions.
        /// </summary>
        private ServerClient m_controller = null;
        /// <summary>
        /// -1 is not a value of any result enum the popups declare, so it stays distinct from every
        /// real outcome until a handler writes one.
        /// </summary>
        private int m_result = -1;
        /// <summary>
        /// Stays null when the controller supplies no window handle.
        /// </summary>
        private System.Windows.Interop.WindowInteropHelper m_windowInteropHelper = null;

        #endregion Private Fields

        #region Public Properties

        public ServerClient Controller
        {
            get { return this.m_controller; }
        }

        public int Result
        {
            get
            {
                return m_result;
            }
            set
            {
                this.m_result = value;
            }
        }

        public System.Windows.Interop.WindowInteropHelper WindowInteropHelper
        {
            get { return this.m_windowInteropHelper; }
        }

        #endregion Public Properties

        #region Public Constructors

        public PopUp(ServerClient controller)
        {
            // Window_Loaded runs once the window is loaded, placing it off the right edge and
            // starting the slide-in.
            Loaded += Window_Loaded;
            this.m_controller = controller;

            // With a host window handle the popup is owned by that window and so stays above it;
            // with no handle, or if setting the owner throws, Topmost keeps it above other windows
            // instead.
            if (this.m_controller.WindowHandle != IntPtr.Zero)
            {
                try
                {
                    m_windowInteropHelper = new System.Windows.Interop.WindowInteropHelper(this);
                    m_windowInteropHelper.Owner = this.m_controller.WindowHandle;
                }
                catch (Exception)
                {
                    this.Topmost = true;
                }
            }
            else
            {
                this.Topmost = true;
            }

            // Each listed application value gets its own normal, mouse-over and pressed brushes
            // under fixed resource keys; every other value, None included, falls to the default
            // set. Subclasses save and restore these keys around InitializeComponent.
            switch (this.m_controller.ProductOfficeApplication)
            {
                case ServerClient.OfficeApplicationNames.Access:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a4373a"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#912c2f"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#6c1e01"));
                    break;

                case ServerClient.OfficeApplicationNames.Excel:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#217346"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#0e5c2f"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#004b1c"));
                    break;

                case ServerClient.OfficeApplicationNames.Outlook:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#106ebe"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#005a9e"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#004578"));
                    break;

                case ServerClient.OfficeApplicationNames.PowerPoint:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#b7472a"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a92b1a"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#740912"));
                    break;

                case ServerClient.OfficeApplicationNames.Word:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#2b579a"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#124078"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#002050"));
                    break;

                case ServerClient.OfficeApplicationNames.Office:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#d83b01"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#a92b1a"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#740912"));
                    break;

                default:
                    Resources["MainThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#428bca"));
                    Resources["MouseOverThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#286090"));
                    Resources["PressedThemeColor"] = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#204d73"));
                    break;
            }

            // WPF only allows AllowsTransparency to change before the window is first shown, so it
            // is set here in the constructor.
            this.AllowsTransparency = true;
            this.MaxWidth = 425;
            this.ShowInTaskbar = false;
            this.Title = string.Format(DranoNia.AutoUpdate.Resources.PopUps.PopUp.txtTitle, m_controller.ProductName);
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Opacity falls from 1 to 0 in 0.25 s while Left moves right over 0.5 s, so the window is
        /// invisible before it finishes moving, and the storyboard's Completed fires after the
        /// longer child. For example, with a work area right edge of 1920 and Width 425, Left goes
        /// from 1495 to 1920. Logs and returns null if building fails.
        /// </summary>
        public Storyboard GetSlideAndFadeOutStoryBoard()
        {
            Storyboard storyboard = null;
            DoubleAnimation animationOpacity = null;
            DoubleAnimation animationLeft = null;

            try
            {
                storyboard = new Storyboard();

                animationOpacity = new DoubleAnimation();
                animationOpacity.From = 1;
                animationOpacity.To = 0;
                animationOpacity.Duration = new Duration(TimeSpan.Parse("0:0:0.25"));
                Storyboard.SetTarget(animationOpacity, this);
                Storyboard.SetTargetProperty(animationOpacity, new PropertyPath(OpacityProperty));
                storyboard.Children.Add(animationOpacity);

                animationLeft = new DoubleAnimation();
                // Starts from the resting position the slide-in ends at, flush with the right edge
                // of the work area.
                animationLeft.From = SystemParameters.WorkArea.Right - this.Width;
                animationLeft.To = SystemParameters.WorkArea.Right;
                animationLeft.Duration = new Duration(TimeSpan.Parse("0:0:0.5"));
                Storyboard.SetTarget(animationLeft, this);
                Storyboard.SetTargetProperty(animationLeft, new PropertyPath(LeftProperty));
                storyboard.Children.Add(animationLeft);

                return storyboard;
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
                return null;
            }
        }

        /// <summary>
        /// Mirror of the slide-out: Left moves from the work area's right edge to Right minus Width
        /// while opacity rises from 0 to 1, both over 0.5 s, so the popup comes to rest flush with
        /// the right edge.
        /// </summary>
        public Storyboard GetSlideAndFadeInStoryBoard()
        {
            Storyboard storyboard = null;
            DoubleAnimation animationOpacity = null;
            DoubleAnimation animationLeft = null;

            try
            {
                storyboard = new Storyboard();

                animationOpacity = new DoubleAnimation();
                animationOpacity.From = 0;
                animationOpacity.To = 1;
                animationOpacity.Duration = new Duration(TimeSpan.Parse("0:0:0.5"));
                Storyboard.SetTarget(animationOpacity, this);
                Storyboard.SetTargetProperty(animationOpacity, new PropertyPath(OpacityProperty));
                storyboard.Children.Add(animationOpacity);

                animationLeft = new DoubleAnimation();
                animationLeft.From = SystemParameters.WorkArea.Right;
                animationLeft.To = SystemParameters.WorkArea.Right - this.Width;
                animationLeft.Duration = new Duration(TimeSpan.Parse("0:0:0.5"));
                Storyboard.SetTarget(animationLeft, this);
                Storyboard.SetTargetProperty(animationLeft, new PropertyPath(LeftProperty));
                storyboard.Children.Add(animationLeft);

                return storyboard;
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
                return null;
            }
        }

        /// <summary>
        /// Closing is deferred to the Completed handler so the window stays open until the
        /// slide-out has finished; subclass handlers call this after setting Result.
        /// </summary>
        public void Done()
        {
            Storyboard storyboard = null;

            try
            {
                storyboard = this.GetSlideAndFadeOutStoryBoard();
                storyboard.Completed += SlideAndFadeOutStoryBoard_Completed;
                storyboard.Begin();
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        public void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Storyboard storyboard = null;

            try
            {
                // The window is placed just past the right edge with its bottom on the work area's
                // bottom before the slide-in starts, so it enters from the right into the
                // bottom-right corner.
                this.Left = SystemParameters.WorkArea.Right;
                this.Top = SystemParameters.WorkArea.Bottom - this.Height;
                storyboard = GetSlideAndFadeInStoryBoard();
                storyboard.Begin();
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        #endregion Public Methods

        #region Private Methods

        private void SlideAndFadeOutStoryBoard_Completed(object storyBoard, EventArgs ea)
        {
            try
            {
                // Runs when the slide-out storyboard finishes, so the window closes only after the
                // animation.
                this.Close();
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        #endregion Private Methods
    }
}
