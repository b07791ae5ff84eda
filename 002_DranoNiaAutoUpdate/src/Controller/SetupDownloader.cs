/*
 * Downloads the latest free release's setup file in the background into the work directory. Each
 * progress step and the final result go to ServerClient, which forwards them to the download
 * pop-up or, in silent execution, starts installation. A new client is created for each download
 * and disposed once its completion is handled.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;

namespace DranoNia.AutoUpdate.Controller {

    internal class SetupDownloader {

        #region Constants

        public const long MAXIMUMFILESIZE = 500000000L;

        #endregion

        #region Variables

        /// <summary>
        /// Replaced on each download, so CancelDownloading acts on the most recent one.
        /// </summary>
        private OptimizedWebClient m_client;
        private ServerClient m_parent;

        #endregion

        #region Constructors

        public SetupDownloader( ServerClient parent ) {
            m_parent = parent;
            m_client = null;
        }

        #endregion

        #region Methods

        private void Client_DownloadProgressChanged( object sender, DownloadProgressChangedEventArgs e ) {
            try {
                m_parent.UpdateDownloadProgress( e );
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
            }
        }

        /// <summary>
        /// If forwarding the result throws, the exception is reported as a failed completion
        /// instead, so the pop-up still receives an end state; the client is disposed either way.
        /// </summary>
        private void Client_DownloadFileCompleted( object sender, AsyncCompletedEventArgs e ) {
            try {
                m_parent.DownloadFinished( e );
            } catch( Exception e2 ) {
                m_parent.Logger.Error( e2 );
                m_parent.DownloadFinished( new AsyncCompletedEventArgs( e2, false, null ) );
            } finally {
                m_client.Dispose();
            }
        }

        /// <summary>
        /// The pop-up is shown before the client starts so progress events have a target. Requests
        /// carry the product's user agent and the feed URL as referer. The file keeps the URL's
        /// last path segment as its name, so .../setup.exe becomes WorkDirectory\setup.exe, and an
        /// existing file of that name is overwritten.
        /// </summary>
        public void DownloadLatestFreeRelease() {
            try {
                m_parent.ShowDownloadPopUp();

                m_client = new OptimizedWebClient();
                m_client.Headers.Add( HttpRequestHeader.UserAgent, m_parent.UserAgent );
                m_client.Headers.Add( HttpRequestHeader.Referer, m_parent.FeedURL );
                m_client.DownloadProgressChanged += Client_DownloadProgressChanged;
                m_client.DownloadFileCompleted += Client_DownloadFileCompleted;
                m_client.DownloadFileAsync( new Uri( m_parent.LatestFreeUpdate.DownloadURL ), Path.Combine( m_parent.WorkDirectory, Path.GetFileName( m_parent.LatestFreeUpdate.DownloadURL ) ) );
            } catch( Exception e ) {
                m_parent.Logger.Error( e );
                // No download runs, so its completion handler neither disposes the client nor ends the pop-up.
                if( m_client != null )
                    m_client.Dispose();
                m_parent.DownloadFinished( new AsyncCompletedEventArgs( e, false, null ) );
            }
        }

        /// <summary>
        /// CancelAsync makes the pending download complete with Cancelled set, which runs
        /// Client_DownloadFileCompleted.
        /// </summary>
        public void CancelDownloading() {
            try {
                m_client.CancelAsync();
            } catch( Exception e ) {
                m_parent.Logger.Error( e );
            }
        }

        #endregion
    }
}
