/*
 * Runs the setup that was downloaded earlier, on background workers, and sends every result back
 * to the parent ServerClient. While the parent reports a non-zero WindowHandle, a waiting worker
 * polls once per second until the handle is zero or the wait is cancelled. It then hands over to
 * the parent's WaitingFinished. Otherwise an install worker finds the setup in WorkDirectory,
 * checks its signature, starts it and watches it until it exits, reporting status text and the
 * outcome to the parent. The Cancel methods only reach a worker that InstallLatestFreeRelease has
 * already created.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Threading;
using DranoNia.AutoUpdate.Resources;

namespace DranoNia.AutoUpdate.Controller {

    internal class SetupInstaller {

        #region Constants

        /// <summary>
        /// Milliseconds; it is both the sleep of the waiting loop and the WaitForExit timeout, so a
        /// cancel is noticed within about one second.
        /// </summary>
        private const int POLLINTERVAL = 1000;

        #endregion

        #region Variables

        /// <summary>
        /// Created anew on each install call and kept here so CancelInstallation can reach it; null
        /// before that.
        /// </summary>
        private BackgroundWorker m_installWorker;
        /// <summary>
        /// Supplies the window handle, work directory, release data, logger and pop-ups, and
        /// receives every progress and completion event.
        /// </summary>
        private ServerClient m_parent;
        private BackgroundWorker m_waitingWorker;

        #endregion

        #region Constructors

        public SetupInstaller( ServerClient parent ) {
            m_parent = parent;
            m_installWorker = null;
            m_waitingWorker = null;
        }

        #endregion

        #region Methods

        /// <summary>
        /// While the product's Office application runs, waits for it to close (WaitingFinished
        /// comes back here); otherwise checks and runs the setup that SetupDownloader saved.
        /// </summary>
        public void InstallLatestFreeRelease() {
            try {
                if( m_parent.WindowHandle != IntPtr.Zero ) {
                    m_parent.ShowWaitingPopUp();

                    m_waitingWorker = new BackgroundWorker();
                    // Without this flag, CancelAsync would throw InvalidOperationException.
                    m_waitingWorker.WorkerSupportsCancellation = true;
                    m_waitingWorker.DoWork += WaitingWorker_DoWork;
                    m_waitingWorker.RunWorkerCompleted += WaitingWorker_RunWorkerCompleted;
                    // The handlers are attached before the start, so no event can fire before they
                    // are there.
                    m_waitingWorker.RunWorkerAsync();
                } else {
                    m_parent.ShowInstallPopUp();

                    m_installWorker = new BackgroundWorker();
                    m_installWorker.WorkerSupportsCancellation = true;
                    // ReportProgress in InstallWorker_DoWork throws unless this is set.
                    m_installWorker.WorkerReportsProgress = true;
                    m_installWorker.DoWork += InstallWorker_DoWork;
                    m_installWorker.ProgressChanged += InstallWorker_ProgressChanged;
                    m_installWorker.RunWorkerCompleted += InstallWorker_RunWorkerCompleted;
                    m_installWorker.RunWorkerAsync();
                }
            } catch( Exception e ) {
                // A failure to show the pop-up or start a worker is only logged; the parent gets
                // no completion event.
                m_parent.Logger.Error( e );
            }
        }

        public void CancelInstallation() {
            try {
                // Only sets CancellationPending, which InstallWorker_DoWork checks before starting
                // the setup and at each poll. Before the first install the field is null, so the
                // call ends in the catch.
                m_installWorker.CancelAsync();
            } catch( Exception e ) {
                m_parent.Logger.Error( e );
            }
        }

        public void CancelWaiting() {
            try {
                m_waitingWorker.CancelAsync();
            } catch( Exception e ) {
                m_parent.Logger.Error( e );
            }
        }

        private void WaitingWorker_DoWork( object sender, DoWorkEventArgs e ) {
            try {
                // If the handle is already zero, the loop is skipped and the wait completes at
                // once as not cancelled.
                while( m_parent.WindowHandle != IntPtr.Zero ) {
                    if( ( ( BackgroundWorker )sender ).CancellationPending ) {
                        // Makes Cancelled true in the completion event, so WaitingFinished can
                        // tell a cancel from a normal end.
                        e.Cancel = true;
                        return;
                    }

                    Thread.Sleep( POLLINTERVAL );
                }
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
                // The rethrow puts the exception into the Error of the completion event after it
                // has been logged.
                throw;
            }
        }

        private void WaitingWorker_RunWorkerCompleted( object sender, RunWorkerCompletedEventArgs e ) {
            try {
                m_parent.WaitingFinished( e );
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
            }
        }

        /// <summary>
        /// Status texts go out with a negative percentage and the text in UserState. A missing
        /// setup, a refused signature and a non-zero exit code end in an error; a cancel while
        /// the setup runs ends it.
        /// </summary>
        private void InstallWorker_DoWork( object sender, DoWorkEventArgs e ) {
            BackgroundWorker worker = ( BackgroundWorker )sender;
            string setupPath = null;

            try {
                setupPath = Path.Combine( m_parent.WorkDirectory, Path.GetFileName( m_parent.LatestFreeUpdate.DownloadURL ) );
                // The first status text is the setup's file name.
                worker.ReportProgress( -1, Path.GetFileName( setupPath ) );

                if( !File.Exists( setupPath ) ) {
                    worker.ReportProgress( -1, Global.txtSetupNotFound );
                    throw new FileNotFoundException( Global.txtSetupNotFound, setupPath );
                }

                if( !IsSignatureAccepted( setupPath ) ) {
                    worker.ReportProgress( -1, Global.txtSignatureNotAccepted );
                    throw new InvalidOperationException( Global.txtSignatureNotAccepted );
                }

                // This is the last check before the setup starts; after this point a cancel kills
                // the running process.
                if( worker.CancellationPending ) {
                    e.Cancel = true;
                    return;
                }

                using( Process setup = Process.Start( setupPath ) ) {
                    m_parent.Logger.Info( "Setup gestartet: " + setupPath );

                    // WaitForExit returns false while the setup is still running after one
                    // interval, so cancellation is checked once per second.
                    while( !setup.WaitForExit( POLLINTERVAL ) ) {
                        if( worker.CancellationPending ) {
                            setup.Kill();
                            e.Cancel = true;
                            return;
                        }
                    }

                    // For example, exit code 5 ends in the error text followed by " (5)".
                    if( setup.ExitCode != 0 ) {
                        throw new InvalidOperationException( Global.txtErrorInstallation + " (" + setup.ExitCode + ")" );
                    }
                }
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
                throw;
            }
        }

        private void InstallWorker_ProgressChanged( object sender, ProgressChangedEventArgs e ) {
            try {
                // Passes on both the negative percentage and the status text in UserState.
                m_parent.UpdateInstallProgress( e );
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
            }
        }

        private void InstallWorker_RunWorkerCompleted( object sender, RunWorkerCompletedEventArgs e ) {
            try {
                // The parent reads Cancelled and Error from these arguments to tell success,
                // cancel and failure apart.
                m_parent.InstallationFinished( e );
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
            }
        }

        /// <summary>
        /// An unsigned file makes CheckCertificate throw; that counts as a refusal like a foreign key.
        /// </summary>
        private bool IsSignatureAccepted( string setupPath ) {
            try {
                return Cryption.CheckCertificate( setupPath );
            } catch( Exception e ) {
                m_parent.Logger.Error( e );
                // Any failure of the check, such as an unsigned file, counts as a refused
                // signature.
                return false;
            }
        }

        #endregion
    }
}
