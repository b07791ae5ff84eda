/*
 * Shows installation progress in a slide-in popup and turns the end of a background installation
 * into an InstallPopUpResult. The controller calls UpdateInstallProgress for each progress report
 * and InstallationFinished on completion, which stores the result and closes the popup through the
 * inherited Done. The abort button records Abort itself and asks the controller to cancel.
 */
using DranoNia.AutoUpdate.Controller;
using System;
using System.Windows;

namespace DranoNia.AutoUpdate.View
{
    /// <summary>
    /// Interaction logic for InstallPopUp.xaml
    /// </summary>
    public partial class InstallPopUp : PopUp
    {
        #region Public Enums

        /// <summary>
        /// Stored in the inherited Result as an int, so the same numbers stand for other outcomes
        /// in the other popups' result enums.
        /// </summary>
        public enum InstallPopUpResult : int
        {
            Abort = 0,
            Error = 1,
            Success = 2
        }

        #endregion Public Enums

        #region Private Methods

        private void BtnAbort_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Result = (int)InstallPopUpResult.Abort;
                // Abort is recorded before cancelling so Result holds it even if
                // CancelInstallation throws; Done in finally closes the popup either way.
                this.Controller.CancelInstallation();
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

        #endregion Private Methods

        #region Public Constructors

        public InstallPopUp(ServerClient controller)
            : base(controller)
        {
            // InitializeComponent can replace the window's resource dictionary with the one
            // declared in XAML, so the theme brushes set by the base constructor are read first
            // and written back afterwards.
            var themeColor = (System.Windows.Media.SolidColorBrush)Resources["MainThemeColor"];
            var mouseOverThemeColor = (System.Windows.Media.SolidColorBrush)Resources["MouseOverThemeColor"];
            var pressedThemeColor = (System.Windows.Media.SolidColorBrush)Resources["PressedThemeColor"];
            InitializeComponent();
            Resources["MainThemeColor"] = themeColor;
            Resources["MouseOverThemeColor"] = mouseOverThemeColor;
            Resources["PressedThemeColor"] = pressedThemeColor;

            this.tbStatus.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.InstallPopUp.txtStatus, string.Empty);
        }

        #endregion Public Constructors

        #region Public Methods

        public void InstallationFinished(System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Cancelled is tested before Error, so a cancelled run that also carries an error
                // is reported as Abort.
                if (e.Cancelled == true)
                {
                    Result = (int)InstallPopUpResult.Abort;
                }
                else if (e.Error != null)
                {
                    Result = (int)InstallPopUpResult.Error;
                }
                else
                {
                    Result = (int)InstallPopUpResult.Success;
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

        public void UpdateInstallProgress(System.ComponentModel.ProgressChangedEventArgs e)
        {
            try
            {
                // A negative percentage marks a status-only report whose UserState becomes the
                // status text while the bar keeps its last value; for example 40 moves the bar to
                // 40 and shows the formatted 40, while -1 with a message only changes tbStatus.
                if (e.ProgressPercentage >= 0)
                {
                    this.pbProgress.Value = e.ProgressPercentage;
                    this.tbProgressPercentage.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.InstallPopUp.txtPercentage, e.ProgressPercentage.ToString());
                    this.pbProgress.Visibility = Visibility.Visible;
                    this.tbProgressPercentage.Visibility = Visibility.Visible;
                }
                else
                {
                    this.tbStatus.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.InstallPopUp.txtStatus, e.UserState);
                }
            }
            catch (Exception ex)
            {
                this.Controller.Logger.Error(ex);
            }
        }

        #endregion Public Methods
    }
}
