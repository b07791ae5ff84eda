/*
 * Shows the free-update prompt. It fills a description with the product name, the new version's
 * number and creation date, and the installed version. It then builds Markdown from an optional
 * advertisement plus a changelog, converts it to HTML and shows it in a WebBrowserOverlay placed
 * over fWebBrowser. When advertising is shown, a one-second DispatcherTimer counts down and keeps
 * the download and skip buttons disabled until it reaches zero. Each of the three buttons stores
 * its FreeUpdateDialogResult as an int in Result and calls Done.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Threading;

using DranoNia.AutoUpdate.Controller;
using DialogTexts = DranoNia.AutoUpdate.Resources.Dialogs.FreeUpdateDialog;


namespace DranoNia.AutoUpdate.View
{
    public partial class FreeUpdateDialog : Dialog
    {
        #region Attributes


        /// <summary>
        /// Ticks once per second during the advertising countdown. It stays null when advertising
        /// is off, which the constructor checks before starting it.
        /// </summary>
        DispatcherTimer m_buttonActivator;


        /// <summary>
        /// Seconds left in the countdown: set to 5 and decremented once per tick.
        /// </summary>
        int m_buttonActivatorCounter;

        #endregion


        /// <summary>
        /// Values are stored in Result as ints, so their declaration order gives 0, 1 and 2.
        /// </summary>
        public enum FreeUpdateDialogResult { SkipThisVersion, RemindMeLater, DownloadAndInstall };
        #region Constructors


        public FreeUpdateDialog(ServerClient controller, bool showAdvertising)
            : base(controller)
        {
            // The three theme brushes are read before the markup is loaded and written back after,
            // so whatever the markup sets for these keys is replaced by the values present
            // beforehand. A missing key is read as null.
            SolidColorBrush mainThemeColor = (SolidColorBrush)Resources["MainThemeColor"];
            SolidColorBrush mouseOverThemeColor = (SolidColorBrush)Resources["MouseOverThemeColor"];
            SolidColorBrush pressedThemeColor = (SolidColorBrush)Resources["PressedThemeColor"];

            InitializeComponent();

			Resources["MainThemeColor"] = mainThemeColor;
			Resources["MouseOverThemeColor"] = mouseOverThemeColor;
			Resources["PressedThemeColor"] = pressedThemeColor;

            // Init the dialog abstract content
            tbDescription.Text = String.Format(DialogTexts.txtDescription, Controller.ProductName + " " +
                                               Controller.LatestFreeUpdate.VersionNumber,
                                               DateTime.Parse(Controller.LatestFreeUpdate.CreationTime).Date.ToString("dd.MM.yyyy"),
                                               Controller.ProductVersion.ToString());

            // Adjust controls visibility and activation status.
            if (showAdvertising)
            {
                // Init the dialog buttons update after a timeout
                m_buttonActivator = new DispatcherTimer();
                m_buttonActivator.Interval = new TimeSpan(0, 0, 1);
                m_buttonActivator.Tick += new EventHandler(UpdateButtons);
                // Trace: the download button first shows (5), ticks at about 1 to 4 seconds show 4
                // down to 1, and the fifth tick reaches 0 and enables both buttons.
                m_buttonActivatorCounter = 5;
                btnDownloadAndInstallNow.IsEnabled = false;
                btnDownloadAndInstallNow.Content = DialogTexts.txtDownloadAndInstallNow + " (" + m_buttonActivatorCounter.ToString() + ")";
                // Skip stays disabled during the countdown; the end of the countdown enables it.
                btnSkipThisVersion.IsEnabled = false;
            }

            string dialogContent = "";

            // Load the advertising content
            if (showAdvertising)
            {
                // An empty advertisement adds no separator, so the changelog heading starts the
                // content.
                dialogContent = LoadAdvertisement();

                if (!String.IsNullOrEmpty(dialogContent))
                {
                    dialogContent += Environment.NewLine + Environment.NewLine;
                }
            }

            // Load the changelog content
            dialogContent += "# " + DialogTexts.txtChangeLogHeader + Environment.NewLine + Environment.NewLine;
            dialogContent += LoadChangeLog();

            // Render the content using a Markdown ** to HTML ** conversion
            dialogContent = MarkdownConverter.ConvertToHTML(dialogContent);

            // Init web browser properties
            WebBrowserOverlay = new WebBrowserOverlay(fWebBrowser);
            WebBrowserOverlay.WebBrowser.NavigateToString(dialogContent);

            if (m_buttonActivator != null)
            {
                // The countdown starts only after the content has been handed to the browser.
                m_buttonActivator.Start();
            }
        }

        #endregion


        #region Private methods

        void UpdateButtons(object sender, EventArgs e)
        {
            try
            {
                // The timer is stopped on every tick and restarted only while time remains, so no
                // tick arrives after the buttons are enabled.
                m_buttonActivator.Stop();

                m_buttonActivatorCounter--;
                if (m_buttonActivatorCounter > 0)
                {
                    // Update buttons text
                    btnDownloadAndInstallNow.Content = DialogTexts.txtDownloadAndInstallNow + " (" + m_buttonActivatorCounter.ToString() + ")";
                    // The skip label gets its count from the first tick on, so it first shows (4)
                    // while its initial text comes from the markup.
                    btnSkipThisVersion.Content = DialogTexts.txtSkipThisVersion + " (" + m_buttonActivatorCounter.ToString() + ")";

                    m_buttonActivator.Start();
                }
                else
                {
                    // Enable all buttons and restore text if needed.
                    btnDownloadAndInstallNow.Content = DialogTexts.txtDownloadAndInstallNow;
                    btnDownloadAndInstallNow.IsEnabled = true;
                    btnSkipThisVersion.Content = DialogTexts.txtSkipThisVersion;
                    btnSkipThisVersion.IsEnabled = true;
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown, so a failure leaves the timer stopped and
                // the buttons as they were.
                Controller.Logger.Error(ex);
            }
        }


        #endregion


        #region Controls EventHandlers


        private void BtnSkipThisVersion_Click(object sender, RoutedEventArgs e)
        {
            // The enum value is assigned before Done so Result already holds the choice when Done
            // runs.
            Result = (int)FreeUpdateDialogResult.SkipThisVersion;
            Done();
        }

        private void BtnRemindMeLater_Click(object sender, RoutedEventArgs e)
        {
            Result = (int)FreeUpdateDialogResult.RemindMeLater;
            Done();
        }

        private void BtnDownloadAndInstallNow_Click(object sender, RoutedEventArgs e)
        {
            Result = (int)FreeUpdateDialogResult.DownloadAndInstall;
            Done();
        }

        #endregion
    }
}
