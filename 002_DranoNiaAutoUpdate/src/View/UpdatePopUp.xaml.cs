/*
 * Offers the latest update and reports which of three choices the user made: remind me later,
 * download and install, or show more. Each handler writes its UpdatePopUpResult into Result and
 * then calls Done, so the value is set before the slide-out starts and can be read once the window
 * has closed. The description is built once in the constructor from the controller's latest
 * release data.
 */
using DranoNia.AutoUpdate.Controller;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace DranoNia.AutoUpdate.View
{
    /// <summary>
    /// Interaction logic for UpdatePopUp.xaml
    /// </summary>
    public partial class UpdatePopUp : PopUp
    {
        #region Public Enums

        /// <summary>
        /// Stored in Result as an int; the same numbers mean other outcomes in the other popups'
        /// result enums.
        /// </summary>
        public enum UpdatePopUpResult : int
        {
            RemindMeLater = 0,
            DownloadAndInstall = 1,
            ShowMore = 2
        }

        #endregion Public Enums

        #region Private Methods

        private void BtnRemindMeLater_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Result = (int)UpdatePopUpResult.RemindMeLater;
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

        private void BtnDownloadAndInstallNow_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Result = (int)UpdatePopUpResult.DownloadAndInstall;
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

        /// <summary>
        /// A mouse-up on the text block acts as a link, ending the popup with ShowMore.
        /// </summary>
        private void TbShowMore_MouseUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                Result = (int)UpdatePopUpResult.ShowMore;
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

        public UpdatePopUp(ServerClient controller)
            : base(controller)
        {
            var themeColor = (System.Windows.Media.SolidColorBrush)Resources["MainThemeColor"];
            var mouseOverThemeColor = (System.Windows.Media.SolidColorBrush)Resources["MouseOverThemeColor"];
            var pressedThemeColor = (System.Windows.Media.SolidColorBrush)Resources["PressedThemeColor"];
            InitializeComponent();
            Resources["MainThemeColor"] = themeColor;
            Resources["MouseOverThemeColor"] = mouseOverThemeColor;
            Resources["PressedThemeColor"] = pressedThemeColor;

            var releaseInfo = this.Controller.LatestFreeUpdate;
            // The first placeholder gets the product name followed by the new version number, the
            // second the release creation time parsed with DateTime.Parse and cut to its date in
            // day.month.year form, and the third the controller's ProductVersion.
            this.tbDescription.Text = string.Format(DranoNia.AutoUpdate.Resources.PopUps.UpdatePopUp.txtDescription, this.Controller.ProductName + " " + releaseInfo.VersionNumber, DateTime.Parse(releaseInfo.CreationTime).Date.ToString("dd.MM.yyyy"), this.Controller.ProductVersion);
        }

        #endregion Public Constructors
    }
}
