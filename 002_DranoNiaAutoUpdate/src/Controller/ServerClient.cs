/*
 * Runs update checks for one product tied to an Office application. A five-second DispatcherTimer
 * polls until a randomized due time, then asks the feed listener for the latest free and paid
 * releases and decides which notification to show. User choices in the pop-ups and dialogs come
 * back through their Closed handlers, which start the download, count or reset reminder deferrals,
 * or record a skipped version. The downloader and installer report progress and completion through
 * the public callbacks here, which forward to the current pop-up or, in silent execution, go
 * straight on to installation. The skipped version and reminder count persist as encrypted,
 * compressed registry values keyed by the product code, and most members catch and log their own
 * exceptions instead of throwing.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Windows.Threading;
using Microsoft.Win32;
using static DranoNia.AutoUpdate.Model.ServerResponse;
using DranoNia.AutoUpdate.Resources;
using DranoNia.AutoUpdate.View;
using DranoNia.Logging;

namespace DranoNia.AutoUpdate.Controller {

    /// <summary>
    /// Acts as the hub that ProductInformations, the feed listener, the downloader, the installer
    /// and every window receive in their constructors, so they read product data and report results
    /// through this instance rather than through each other.
    /// </summary>
    public class ServerClient {

        #region Enums

        #region OfficeApplicationNames

        /// <summary>
        /// Selects which Office process WindowHandle searches for; Office and None have no process
        /// name mapped, so they yield IntPtr.Zero.
        /// </summary>
        public enum OfficeApplicationNames {
            Access,
            Excel,
            Outlook,
            PowerPoint,
            Word,
            Office,
            None
        }

        #endregion

        #endregion

        #region Constants

        /// <summary>
        /// Deferrals tolerated before escalating: the check is count &gt; 3, so counts 0 through 3
        /// still get the small pop-up, and after a fourth RemindMeLater the next free-update
        /// notification shows the full dialog.
        /// </summary>
        private const int REMINDMELATERLIMIT = 3;

        #endregion

        #region Variables

        /// <summary>
        /// Fires every five seconds while running; each tick only compares the clock with
        /// m_nextRequest, so the interval sets polling granularity, not how often the feed is
        /// fetched.
        /// </summary>
        private DispatcherTimer m_automaticChecker;
        private FeedListener m_feedListener;
        private Logger m_logger;
        /// <summary>
        /// UTC time from which the next automatic feed request is due; assigned only by
        /// CalculateNextRequest.
        /// </summary>
        private DateTime m_nextRequest;
        private ProductInformations m_productInformations;
        private string m_registryKeyPath;
        private SetupDownloader m_setupDownloader;
        private SetupInstaller m_setupInstaller;

        /// <summary>
        /// DateTime.MaxValue is a special case in ShowFreeUpdateNotification: it forces the full
        /// free-update dialog regardless of the reminder count and passes true to it.
        /// </summary>
        private DateTime m_maintenanceEnd;
        /// <summary>
        /// Persisted in the registry as RemindMeLaterCount; raised by each RemindMeLater choice and
        /// set back to zero whenever a full dialog closes.
        /// </summary>
        private int m_remindMeLaterCount;
        /// <summary>
        /// When true, the Show methods here create no window: free updates download and install
        /// without prompting, and paid updates are ignored.
        /// </summary>
        private bool m_silentExecution;
        /// <summary>
        /// Persisted as SkippedVersion and shared by free and paid releases; only automatic checks
        /// compare against it.
        /// </summary>
        private Version m_skippedVersion;
        /// <summary>
        /// Holds the log file and downloaded setups; the constructor creates it if missing.
        /// </summary>
        private string m_workDirectory;

        #region Windows

        /// <summary>
        /// Pop-up fields keep the current instance so progress and completion callbacks from the
        /// downloader and installer can reach it; each Show call replaces the previous reference.
        /// </summary>
        private DownloadPopUp m_downloadPopUp;
        private ErrorPopUp m_errorPopUp;
        private InfoPopUp m_infoPopUp;
        private InstallPopUp m_installPopUp;
        private UpdatePopUp m_updatePopUp;
        private WaitingPopUp m_waitingPopUp;

        private SuccessfulPopUp m_successfulPopUp;
        private FreeUpdateDialog m_freeUpdateDialog;
        private PaidUpdateDialog m_paidUpdateDialog;

        #endregion

        #endregion

        #region Properties

        /// <summary>
        /// Returns an empty string both when no feed response has been received yet and when
        /// reading it fails.
        /// </summary>
        public string Advertisement {
            get {
                try {
                    if( m_feedListener.LastResponse != null ) {
                        return m_feedListener.LastResponse.Advertisement;
                    }

                    return string.Empty;
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return string.Empty;
                }
            }
        }

        public string FeedURL {
            get {
                return m_feedListener.URL;
            }
        }

        /// <summary>
        /// These release lookups return null on any exception, so for callers null means either no
        /// release or a failed lookup.
        /// </summary>
        public Release[] FreeUpdates {
            get {
                try {
                    return m_feedListener.GetFreeUpdates();
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return null;
                }
            }
        }

        public Release LatestFreeUpdate {
            get {
                try {
                    return m_feedListener.GetLatestFreeUpdate();
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return null;
                }
            }
        }

        public Release LatestPaidUpdate {
            get {
                try {
                    return m_feedListener.GetLatestPaidUpdate();
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return null;
                }
            }
        }

        public Logger Logger {
            get {
                return m_logger;
            }
        }

        public DateTime MaintenanceEnd {
            get {
                return m_maintenanceEnd;
            }
        }

        public string ProductName {
            get {
                return m_productInformations.Name;
            }
        }

        public string ProductCode {
            get {
                return m_productInformations.Code;
            }
        }

        public string ProductFullPath {
            get {
                return m_productInformations.FullPath;
            }
        }

        public OfficeApplicationNames ProductOfficeApplication {
            get {
                return m_productInformations.OfficeApplication;
            }
        }

        public Version ProductVersion {
            get {
                return m_productInformations.Version;
            }
        }

        /// <summary>
        /// Joins this assembly's major and minor version with the product code, product version,
        /// Office version and Windows version, giving the form AutoUpdate/2.1 (&lt;code&gt;
        /// &lt;version&gt;; &lt;office&gt;; &lt;windows&gt;); returns an empty string if any part
        /// throws.
        /// </summary>
        public string UserAgent {
            get {
                try {
                    return "AutoUpdate/" + Assembly.GetExecutingAssembly().GetName().Version.Major + "." + Assembly.GetExecutingAssembly().GetName().Version.Minor + " (" + m_productInformations.Code + " " + m_productInformations.Version + "; " + SystemInformations.GetOfficeVersion() + "; " + SystemInformations.GetWindowsVersion() + ")";
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Returns the main window of the first running process for the product's Office
        /// application. The result is IntPtr.Zero for Office or None, when no such process runs, or
        /// on error; with several instances running, the process list order decides which one is
        /// used.
        /// </summary>
        public IntPtr WindowHandle {
            get {
                Process[] processes = null;

                try {
                    switch( ProductOfficeApplication ) {
                        case OfficeApplicationNames.Access:
                            processes = Process.GetProcessesByName( "msaccess" );
                            break;
                        case OfficeApplicationNames.Excel:
                            processes = Process.GetProcessesByName( "excel" );
                            break;
                        case OfficeApplicationNames.Outlook:
                            processes = Process.GetProcessesByName( "outlook" );
                            break;
                        case OfficeApplicationNames.PowerPoint:
                            processes = Process.GetProcessesByName( "powerpnt" );
                            break;
                        case OfficeApplicationNames.Word:
                            processes = Process.GetProcessesByName( "winword" );
                            break;
                    }

                    if( processes != null && processes.Length != 0 ) {
                        return processes[0].MainWindowHandle;
                    }

                    return IntPtr.Zero;
                } catch( Exception e ) {
                    m_logger.Error( e );
                    return IntPtr.Zero;
                }
            }
        }

        public string WorkDirectory {
            get {
                return m_workDirectory;
            }
            set {
                m_workDirectory = value;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Order matters: the logger, registry path and product information must exist before the
        /// registry reads at the end, because GetRegistryValue logs through m_logger and decrypts
        /// with the product code. The helpers receive this instance while it is still being built,
        /// so fields assigned after them, such as m_skippedVersion and m_silentExecution, are still
        /// unset during their constructors.
        /// </summary>
        public ServerClient( OfficeApplicationNames productOfficeApplication, string productName, string productFullPath, string productCode, Version productVersion, string registryKeyPath, DateTime maintenanceEnd, string workDirectory, bool silentExecution ) {
            // The directory is created before the logger because the log file lives inside it.
            if( !Directory.Exists( workDirectory ) ) {
                Directory.CreateDirectory( workDirectory );
            }

            m_workDirectory = workDirectory;
            m_logger = new Logger(Path.Combine(workDirectory, "AutoUpdate.txt"), Logger.LoggingLevel.Error );
            m_productInformations = new ProductInformations( this, productName, productFullPath, productOfficeApplication, productCode, productVersion );
            m_registryKeyPath = registryKeyPath;

            m_maintenanceEnd = maintenanceEnd;

            m_feedListener = new FeedListener( this );
            m_setupDownloader = new SetupDownloader( this );
            m_setupInstaller = new SetupInstaller( this );

            m_automaticChecker = new DispatcherTimer();
            m_automaticChecker.Interval = new TimeSpan( 0, 0, 0, 5, 0 );
            m_automaticChecker.Tick += CheckUpdatesAutomatically;

            m_skippedVersion = Version.Parse( GetRegistryValue( "SkippedVersion", "0.0.0.0" ) );
            m_remindMeLaterCount = int.Parse( GetRegistryValue( "RemindMeLaterCount", "0" ) );

            m_silentExecution = silentExecution;
        }

        /// <summary>
        /// Same as the main constructor with silent execution off, so each notification shows its
        /// window.
        /// </summary>
        public ServerClient( OfficeApplicationNames productOfficeApplication, string productName, string productFullPath, string productCode, Version productVersion, string registryKeyPath, DateTime maintenanceEnd, string workDirectory )
            : this( productOfficeApplication, productName, productFullPath, productCode, productVersion, registryKeyPath, maintenanceEnd, workDirectory, false ) {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Starts only when the feed listener's status is OK or still empty; any other status
        /// leaves the timer off. The due time is computed first so the first tick has a target.
        /// </summary>
        public void StartAutomatic() {
            try {
                if( m_feedListener.Status == "OK" || string.IsNullOrEmpty( m_feedListener.Status ) ) {
                    CalculateNextRequest();
                    m_automaticChecker.Start();
                    m_logger.Info( "Timer für automatische Abfrage startet." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void StopAutomatic() {
            try {
                m_automaticChecker.Stop();
                m_logger.Info( "Timer für automatische Abfrage gestoppt." );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Does nothing until the due time passes. The timer is stopped before checking because
        /// CheckUpdates can open modal dialogs whose message loop keeps delivering ticks, which
        /// would re-enter the check while m_nextRequest is still in the past. CheckUpdates
        /// recomputes m_nextRequest, and the timer restarts only if the feed status is OK or empty.
        /// </summary>
        private void CheckUpdatesAutomatically( object sender, EventArgs e ) {
            try {
                if( DateTime.UtcNow >= m_nextRequest ) {
                    m_automaticChecker.Stop();

                    CheckUpdates( true );

                    if( m_feedListener.Status == "OK" || string.IsNullOrEmpty( m_feedListener.Status ) ) {
                        m_automaticChecker.Start();
                    }
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Silent execution downloads at once. Otherwise the small pop-up is used until the
        /// reminder count exceeds the limit; then, or whenever maintenanceEnd is DateTime.MaxValue,
        /// the modal free-update dialog is shown, with true passed only in the MaxValue case.
        /// </summary>
        public void ShowFreeUpdateNotification() {
            try {
                if( m_silentExecution ) {
                    DownloadLatestFreeRelease();
                } else {
                    if( m_remindMeLaterCount > REMINDMELATERLIMIT || m_maintenanceEnd == DateTime.MaxValue ) {
                        if( m_maintenanceEnd == DateTime.MaxValue ) {
                            m_freeUpdateDialog = new FreeUpdateDialog( this, true );
                        } else {
                            m_freeUpdateDialog = new FreeUpdateDialog( this, false );
                        }

                        m_freeUpdateDialog.Closed += FreeUpdateDialog_Closed;
                        // ShowDialog blocks until the dialog has closed, so the log entry below is
                        // written after the user's choice is handled.
                        m_freeUpdateDialog.ShowDialog();

                        m_logger.Info( "Gratis-Update-Dialog angezeigt." );
                    } else {
                        m_updatePopUp = new UpdatePopUp( this );
                        m_updatePopUp.Closed += UpdatePopUp_Closed;
                        // Show is non-modal; the choice arrives later through UpdatePopUp_Closed.
                        m_updatePopUp.Show();

                        m_logger.Info( "Gratis-Update-Meldung angezeigt." );
                    }
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Paid updates cannot proceed silently, so in silent execution nothing is shown and no
        /// choice is recorded.
        /// </summary>
        public void ShowPaidUpdateNotification() {
            try {
                if( !m_silentExecution ) {
                    m_paidUpdateDialog = new PaidUpdateDialog( this );
                    m_paidUpdateDialog.Closed += PaidUpdateDialog_Closed;
                    m_paidUpdateDialog.ShowDialog();

                    m_logger.Info( "Update-Dialog angezeigt." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Error and info pop-ups register no Closed handler; they end the flow they report on.
        /// </summary>
        public void ShowErrorPopUp( string message, string title ) {
            try {
                if( !m_silentExecution ) {
                    m_errorPopUp = new ErrorPopUp( this, message, title );
                    m_errorPopUp.Show();

                    m_logger.Info( "Fehlermeldung angezeigt: " + message );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void ShowInfoPopUp( string message, string title ) {
            try {
                if( !m_silentExecution ) {
                    m_infoPopUp = new InfoPopUp( this, message, title );
                    m_infoPopUp.Show();

                    m_logger.Info( "Infomeldung angezeigt: " + message );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void ShowSuccessPopUp() {
            try {
                if( !m_silentExecution ) {
                    m_successfulPopUp = new SuccessfulPopUp( this );
                    m_successfulPopUp.Show();

                    m_logger.Info( "Erfolgsmeldung angezeigt." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Must run before a download starts so that UpdateDownloadProgress and DownloadFinished
        /// find the new pop-up in m_downloadPopUp.
        /// </summary>
        public void ShowDownloadPopUp() {
            try {
                if( !m_silentExecution ) {
                    m_downloadPopUp = new DownloadPopUp( this );
                    m_downloadPopUp.Closed += DownloadPopUp_Closed;
                    m_downloadPopUp.Show();

                    m_logger.Info( "Downloadmeldung angezeigt." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Sets m_installPopUp, which UpdateInstallProgress and InstallationFinished forward to.
        /// </summary>
        public void ShowInstallPopUp() {
            try {
                if( !m_silentExecution ) {
                    m_installPopUp = new InstallPopUp( this );
                    m_installPopUp.Closed += InstallPopUp_Closed;
                    m_installPopUp.Show();

                    m_logger.Info( "Installationsmeldung angezeigt." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Sets m_waitingPopUp, which WaitingFinished forwards to.
        /// </summary>
        public void ShowWaitingPopUp() {
            try {
                if( !m_silentExecution ) {
                    m_waitingPopUp = new WaitingPopUp( this );
                    m_waitingPopUp.Closed += WaitingPopUp_Closed;
                    m_waitingPopUp.Show();

                    m_logger.Info( "Vorbereitungsmeldung angezeigt." );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Routes the small pop-up's choice: download now, defer and count it, or escalate to the
        /// full dialog with false as its flag. Any other result does nothing.
        /// </summary>
        private void UpdatePopUp_Closed( object sender, EventArgs e ) {
            try {
                m_logger.Info( "Updatemeldung geschlossen: " + ( ( UpdatePopUp )sender ).Result );

                switch( ( UpdatePopUp.UpdatePopUpResult )( ( UpdatePopUp )sender ).Result ) {
                    case UpdatePopUp.UpdatePopUpResult.DownloadAndInstall:
                        DownloadLatestFreeRelease();
                        break;
                    case UpdatePopUp.UpdatePopUpResult.RemindMeLater:
                        IncrementRemindMeLaterCount();
                        break;
                    case UpdatePopUp.UpdatePopUpResult.ShowMore:
                        m_freeUpdateDialog = new FreeUpdateDialog( this, false );
                        m_freeUpdateDialog.Closed += FreeUpdateDialog_Closed;
                        m_freeUpdateDialog.ShowDialog();
                        break;
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// A successful download leads straight to installing the latest free release; abort and
        /// error end the flow with a message.
        /// </summary>
        private void DownloadPopUp_Closed( object sender, EventArgs e ) {
            try {
                m_logger.Info( "Downloadmeldung geschlossen: " + ( ( DownloadPopUp )sender ).Result );

                switch( ( DownloadPopUp.DownloadPopUpResult )( ( DownloadPopUp )sender ).Result ) {
                    case DownloadPopUp.DownloadPopUpResult.Abort:
                        ShowInfoPopUp( Global.txtAbortDownload, Global.txtAbortDownloadTitle );
                        break;
                    case DownloadPopUp.DownloadPopUpResult.Error:
                        ShowErrorPopUp( Global.txtErrorDownload, Global.txtErrorOccurred );
                        break;
                    case DownloadPopUp.DownloadPopUpResult.Success:
                        m_setupInstaller.InstallLatestFreeRelease();
                        break;
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Last step of the interactive flow: success shows the success pop-up, while abort or
        /// error show the matching message.
        /// </summary>
        private void InstallPopUp_Closed( object sender, EventArgs e ) {
            try {
                m_logger.Info( "Installationsmeldung geschlossen: " + ( ( InstallPopUp )sender ).Result );

                switch( ( InstallPopUp.InstallPopUpResult )( ( InstallPopUp )sender ).Result ) {
                    case InstallPopUp.InstallPopUpResult.Abort:
                        ShowInfoPopUp( Global.txtAbortInstallation, Global.txtAbortInstallationTitle );
                        break;
                    case InstallPopUp.InstallPopUpResult.Error:
                        ShowErrorPopUp( Global.txtErrorInstallation, Global.txtErrorOccurred );
                        break;
                    case InstallPopUp.InstallPopUpResult.Success:
                        ShowSuccessPopUp();
                        break;
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Here the Close result, not a success result, continues to installation; the abort and
        /// error messages reuse the installation texts.
        /// </summary>
        private void WaitingPopUp_Closed( object sender, EventArgs e ) {
            try {
                m_logger.Info( "Vorbereitungsmeldung geschlossen: " + ( ( WaitingPopUp )sender ).Result );

                switch( ( WaitingPopUp.WaitingPopUpResult )( ( WaitingPopUp )sender ).Result ) {
                    case WaitingPopUp.WaitingPopUpResult.Abort:
                        ShowInfoPopUp( Global.txtAbortInstallation, Global.txtAbortInstallationTitle );
                        break;
                    case WaitingPopUp.WaitingPopUpResult.Error:
                        ShowErrorPopUp( Global.txtErrorInstallation, Global.txtErrorOccurred );
                        break;
                    case WaitingPopUp.WaitingPopUpResult.Close:
                        m_setupInstaller.InstallLatestFreeRelease();
                        break;
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Each close resets the reminder count first, whatever the choice. A result of -1 skips
        /// the switch, so only the reset applies. SkipThisVersion stores the latest free version
        /// both in the registry and in m_skippedVersion, so later automatic checks in this session
        /// hide it at once.
        /// </summary>
        private void FreeUpdateDialog_Closed( object sender, EventArgs e ) {
            try {
                ResetRemindMeLaterCount();
                m_logger.Info( "Gratis-Update-Dialog geschlossen: " + ( ( FreeUpdateDialog )sender ).Result );

                if( ( ( FreeUpdateDialog )sender ).Result != -1 ) {
                    switch( ( FreeUpdateDialog.FreeUpdateDialogResult )( ( FreeUpdateDialog )sender ).Result ) {
                        case FreeUpdateDialog.FreeUpdateDialogResult.SkipThisVersion:
                            SetRegistryValue( "SkippedVersion", LatestFreeUpdate.VersionNumber );
                            m_skippedVersion = Version.Parse( LatestFreeUpdate.VersionNumber );
                            break;
                        case FreeUpdateDialog.FreeUpdateDialogResult.DownloadAndInstall:
                            DownloadLatestFreeRelease();
                            break;
                        case FreeUpdateDialog.FreeUpdateDialogResult.RemindMeLater:
                            IncrementRemindMeLaterCount();
                            break;
                    }
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Mirrors FreeUpdateDialog_Closed, but SkipThisVersion writes the latest paid version into
        /// the same SkippedVersion value, replacing any skipped free version. BuyNow opens the shop
        /// catalogue page for the product code through the shell.
        /// </summary>
        private void PaidUpdateDialog_Closed( object sender, EventArgs e ) {
            try {
                ResetRemindMeLaterCount();
                m_logger.Info( "Update-Dialog geschlossen: " + ( ( PaidUpdateDialog )sender ).Result );

                if( ( ( PaidUpdateDialog )sender ).Result != -1 ) {
                    switch( ( PaidUpdateDialog.PaidUpdateDialogResult )( ( PaidUpdateDialog )sender ).Result ) {
                        case PaidUpdateDialog.PaidUpdateDialogResult.SkipThisVersion:
                            SetRegistryValue( "SkippedVersion", LatestPaidUpdate.VersionNumber );
                            m_skippedVersion = Version.Parse( LatestPaidUpdate.VersionNumber );
                            break;
                        case PaidUpdateDialog.PaidUpdateDialogResult.BuyNow:
                            Process.Start( "http://www.shop.example/katalog/" + m_productInformations.Code );
                            break;
                        case PaidUpdateDialog.PaidUpdateDialogResult.RemindMeLater:
                            IncrementRemindMeLaterCount();
                            break;
                    }
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Forwarded from the downloader's progress event to the current download pop-up.
        /// </summary>
        public void UpdateDownloadProgress( DownloadProgressChangedEventArgs e ) {
            try {
                m_downloadPopUp.UpdateDownloadProgress( e );
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// In silent execution, installation starts only if the download reported no error, and a
        /// failed download ends without a message. Otherwise the pop-up receives the result, and
        /// its Closed handler decides what follows.
        /// </summary>
        public void DownloadFinished( AsyncCompletedEventArgs e ) {
            try {
                if( m_silentExecution ) {
                    if( e.Error == null ) {
                        m_setupInstaller.InstallLatestFreeRelease();
                    }
                } else {
                    m_downloadPopUp.DownloadFinished( e );
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        public void UpdateInstallProgress( ProgressChangedEventArgs e ) {
            try {
                m_installPopUp.UpdateInstallProgress( e );
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Silent execution ignores the installation result here.
        /// </summary>
        public void InstallationFinished( RunWorkerCompletedEventArgs e ) {
            try {
                if( !m_silentExecution ) {
                    m_installPopUp.InstallationFinished( e );
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// Follows the same split as DownloadFinished: silent execution installs when no error was
        /// reported, otherwise the waiting pop-up receives the result.
        /// </summary>
        public void WaitingFinished( RunWorkerCompletedEventArgs e ) {
            try {
                if( m_silentExecution ) {
                    if( e.Error == null ) {
                        m_setupInstaller.InstallLatestFreeRelease();
                    }
                } else {
                    m_waitingPopUp.WaitingFinished( e );
                }
            } catch( Exception e2 ) {
                m_logger.Error( e2 );
            }
        }

        /// <summary>
        /// The due time is the date part of the last request, plus the feed interval in days (7
        /// without a response), plus 0–6 random days, at a random hour from 8 to 17 and minute from
        /// 0 to 58. For example, a last request on day D at 14:20 with interval 3 and random values
        /// 2, 9 and 30 gives day D+5 at 09:30.
        /// </summary>
        public void CalculateNextRequest() {
            Random random = null;

            try {
                random = new Random();

                // A listener that has never made a request counts as having requested now, so the
                // first check falls no earlier than one interval after today's date.
                if( m_feedListener.LastRequest == DateTime.MinValue ) {
                    m_feedListener.LastRequest = DateTime.UtcNow;
                }

                if( m_feedListener.LastResponse != null ) {
                    m_nextRequest = m_feedListener.LastRequest.Date.AddDays( m_feedListener.LastResponse.Interval );
                } else {
                    m_nextRequest = m_feedListener.LastRequest.Date.AddDays( 7 );
                }

                // Date strips any time already present, and Random.Next excludes its upper bound,
                // so the hour is 8–17 and the minute 0–58.
                m_nextRequest = m_nextRequest.Date.AddDays( random.Next( 0, 7 ) );
                m_nextRequest = m_nextRequest.AddHours( random.Next( 8, 18 ) );
                m_nextRequest = m_nextRequest.AddMinutes( random.Next( 0, 59 ) );

                m_logger.Info( "Nächster automatischer Abfragezeitpunkt: " + m_nextRequest.ToString() );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void CancelInstallation() {
            try {
                m_setupInstaller.CancelInstallation();
                m_logger.Info( "Installation abgebrochen." );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void CancelWaiting() {
            try {
                m_setupInstaller.CancelWaiting();
                m_logger.Info( "Vorbereitung abgebrochen." );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// The downloader's completion handler still runs after cancelling and reports the outcome
        /// through DownloadFinished.
        /// </summary>
        public void CancelDownloading() {
            try {
                m_setupDownloader.CancelDownloading();
                m_logger.Info( "Download abgebrochen." );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Manual checks ignore the skipped version and report when nothing is available.
        /// </summary>
        public void CheckUpdatesManually() {
            try {
                m_logger.Info( "Manueller Abruf von Updates abgerufen." );
                CheckUpdates( false );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        private void CheckUpdates( bool automaticCheck ) {
            try {
                m_feedListener.DownloadUpdateFeed( automaticCheck );

                if( m_feedListener.GetLatestFreeUpdate() != null && ( !automaticCheck || ( automaticCheck && ( Version.Parse( m_feedListener.GetLatestFreeUpdate().VersionNumber ) > m_skippedVersion ) ) ) ) {
                    ShowFreeUpdateNotification();
                } else if( m_feedListener.GetLatestPaidUpdate() != null && ( !automaticCheck || ( automaticCheck && ( Version.Parse( m_feedListener.GetLatestPaidUpdate().VersionNumber ) > m_skippedVersion ) ) ) ) {
                    ShowPaidUpdateNotification();
                } else if( !automaticCheck ) {
                    ShowInfoPopUp( string.Format( Global.txtNoUpdatesAvailable, m_productInformations.Name ), Global.txtNoUpdatesAvailableTitle );
                }
            } catch( Exception e ) {
                m_logger.Error( e );
            } finally {
                CalculateNextRequest();
            }
        }

        public void DownloadLatestFreeRelease() {
            try {
                m_setupDownloader.DownloadLatestFreeRelease();
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Counts a deferral and persists it, so the limit holds across sessions.
        /// </summary>
        private void IncrementRemindMeLaterCount() {
            try {
                m_remindMeLaterCount++;
                SetRegistryValue( "RemindMeLaterCount", m_remindMeLaterCount.ToString() );

                m_logger.Info( "RemindMeLaterCount erhöht - Neuer Wert: " + m_remindMeLaterCount );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        public void InstallLatestFreeRelease() {
            try {
                m_setupInstaller.InstallLatestFreeRelease();
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        private void ResetRemindMeLaterCount() {
            try {
                m_remindMeLaterCount = 0;
                SetRegistryValue( "RemindMeLaterCount", m_remindMeLaterCount.ToString() );

                m_logger.Info( "RemindMeLaterCount zurückgesetzt - Neuer Wert: " + m_remindMeLaterCount );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        /// <summary>
        /// Reads a binary value and reverses the storage chain: decrypt with the product code,
        /// decompress, then decode as ASCII. A missing value or any failure, such as a wrong value
        /// type or bad data, returns defaultValue.
        /// </summary>
        public string GetRegistryValue( string name, string defaultValue ) {
            byte[] value = null;

            try {
                value = ( byte[] )Registry.GetValue( m_registryKeyPath, name, null );

                if( value != null ) {
                    return Encoding.ASCII.GetString( Compression.DecompressBytes( Cryption.DecryptBytes( value, m_productInformations.Code ) ) );
                } else {
                    return defaultValue;
                }
            } catch( Exception e ) {
                m_logger.Error( e );
                return defaultValue;
            }
        }

        /// <summary>
        /// Inverse of GetRegistryValue: ASCII bytes are compressed, then encrypted with the product
        /// code, and stored as a binary value; the key is created if absent. Non-ASCII characters
        /// do not survive the round trip.
        /// </summary>
        public void SetRegistryValue( string name, string value ) {
            try {
                Registry.SetValue( m_registryKeyPath, name, Cryption.EncryptBytes( Compression.CompressBytes( Encoding.ASCII.GetBytes( value ) ), m_productInformations.Code ), RegistryValueKind.Binary );
            } catch( Exception e ) {
                m_logger.Error( e );
            }
        }

        #endregion


    }

}
