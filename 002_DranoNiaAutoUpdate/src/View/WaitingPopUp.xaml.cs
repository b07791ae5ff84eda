/*
 * Shows a waiting popup and turns the end of the controller's wait into a WaitingPopUpResult. The
 * controller calls WaitingFinished with the completion arguments, which stores the result and
 * closes the popup through Done. The abort button only asks the controller to cancel; unlike the
 * other popups it neither records a result nor closes the window.
 */
using DranoNia.AutoUpdate.Controller;
using System;
using System.Windows;

namespace DranoNia.AutoUpdate.View
{
    /// <summary>
    /// Interaction logic for WaitingPopUp.xaml
    /// </summary>
    public partial class WaitingPopUp : PopUp
    {
        #region Public Enums

        public enum WaitingPopUpResult : int
        {
            Abort = 0,
            Close = 1,
            Error = 2
        }

        #endregion Public Enums

        #region Private Methods

        private void BtnAbort_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Neither Result nor Done is touched here; when the completion reports Cancelled,
                // WaitingFinished records Abort and closes the popup.
                this.Controller.CancelWaiting();
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        #endregion Private Methods

        #region Public Constructors

        public WaitingPopUp(ServerClient controller)
            : base(controller)
        {
            var themeColor = (System.Windows.Media.SolidColorBrush)Resources["MainThemeColor"];
            var mouseOverThemeColor = (System.Windows.Media.SolidColorBrush)Resources["MouseOverThemeColor"];
            var pressedThemeColor = (System.Windows.Media.SolidColorBrush)Resources["PressedThemeColor"];
            InitializeComponent();
            Resources["MainThemeColor"] = themeColor;
            Resources["MouseOverThemeColor"] = mouseOverThemeColor;
            Resources["PressedThemeColor"] = pressedThemeColor;
        }

        #endregion Public Constructors

        #region Public Methods

        public void WaitingFinished(System.ComponentModel.AsyncCompletedEventArgs e)
        {
            try
            {
                // Cancelled is checked before Error, so a cancelled wait that also carries an
                // error yields Abort; Done runs in finally whatever the outcome.
                if (e.Cancelled == true)
                {
                    Result = (int)WaitingPopUpResult.Abort;
                }
                else if (e.Error != null)
                {
                    Result = (int)WaitingPopUpResult.Error;
                }
                else
                {
                    Result = (int)WaitingPopUpResult.Close;
                }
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

        #endregion Public Methods
    }
}
