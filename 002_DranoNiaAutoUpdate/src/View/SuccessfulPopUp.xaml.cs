/*
 * Confirms a finished update in a popup that closes itself after a visible countdown. Rendering
 * the content starts a one-second DispatcherTimer; each tick lowers the counter shown on the close
 * button until it reaches zero, then records Close and slides the popup out through Done. Moving
 * the mouse over the popup stops the countdown, leaving the close button, which records the same
 * result, to end it.
 */
using DranoNia.AutoUpdate.Controller;
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;

namespace DranoNia.AutoUpdate.View
{
    /// <summary>
    /// Interaction logic for SuccessfulPopUp.xaml
    /// </summary>
    public partial class SuccessfulPopUp : PopUp
    {
        #region Public Enums

        public enum SuccessfulPopUpResult : int
        {
            Close = 0
        }

        #endregion Public Enums

        #region Private Fields

        private DispatcherTimer m_autoClose = null;
        /// <summary>
        /// Seconds left before the popup closes itself; shown in the close button's label.
        /// </summary>
        private int m_autoCloseCounter = 5;

        #endregion Private Fields

        #region Private Methods

        private void AutoClose_Tick(object sender, EventArgs e)
        {
            try
            {
                // The timer is stopped for the length of the tick and restarted only while time
                // remains, so no tick follows the one that calls Done. Trace: starting at 5, four
                // ticks show 4 down to 1 and the fifth reaches 0 and closes, about five seconds
                // after rendering.
                m_autoClose.Stop();
                m_autoCloseCounter--;

                if (m_autoCloseCounter > 0)
                {
                    this.btnClose.Content = DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtClose + " (" + m_autoCloseCounter.ToString() + ")";
                    m_autoClose.Start();
                }
                else
                {
                    this.Result = (int)SuccessfulPopUpResult.Close;
                    this.Done();
                }
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        private void BtnClose_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Stopping the timer first keeps the countdown from also reaching Done while the
                // popup slides out.
                m_autoClose.Stop();
                Result = (int)SuccessfulPopUpResult.Close;
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
            finally
            {
                this.Done();
            }
        }

        private void PopUp_ContentRendered(object sender, EventArgs e)
        {
            try
            {
                // The label starts at the full count, so the first tick's 4 follows a visible 5.
                this.btnClose.Content = DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtClose + " (" + m_autoCloseCounter.ToString() + ")";
                m_autoClose.Start();
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        private void PopUp_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            try
            {
                // The countdown number is dropped from the label; nothing in this class restarts
                // the timer afterwards.
                m_autoClose.Stop();
                this.btnClose.Content = DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtClose;
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        #endregion Private Methods

        #region Public Constructors

        public SuccessfulPopUp(ServerClient controller)
            : base(controller)
        {
            var themeColor = (System.Windows.Media.SolidColorBrush)Resources["MainThemeColor"];
            var mouseOverThemeColor = (System.Windows.Media.SolidColorBrush)Resources["MouseOverThemeColor"];
            var pressedThemeColor = (System.Windows.Media.SolidColorBrush)Resources["PressedThemeColor"];
            InitializeComponent();
            Resources["MainThemeColor"] = themeColor;
            Resources["MouseOverThemeColor"] = mouseOverThemeColor;
            Resources["PressedThemeColor"] = pressedThemeColor;

            // Created here but started only in PopUp_ContentRendered, so the countdown begins once
            // the content is on screen.
            m_autoClose = new DispatcherTimer();
            m_autoClose.Tick += AutoClose_Tick;
            m_autoClose.Interval = new TimeSpan(0, 0, 1);

            // None gets a text with the product name, Office a text with no arguments, and every
            // other value a text naming the enum member of the application.
            if (this.Controller.ProductOfficeApplication == ServerClient.OfficeApplicationNames.None)
            {
                tbDescription.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtDescriptionNone, this.Controller.ProductName);
            }
            else if (this.Controller.ProductOfficeApplication == ServerClient.OfficeApplicationNames.Office)
            {
                tbDescription.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtDescriptionOffice);
            }
            else
            {
                tbDescription.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.SuccessfulPopUp.txtDescription, System.Enum.GetName(typeof(ServerClient.OfficeApplicationNames), this.Controller.ProductOfficeApplication));
            }
        }

        #endregion Public Constructors
    }
}
