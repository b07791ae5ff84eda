using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization.Json;
using DranoNia.AutoUpdate.Model;

namespace DranoNia.AutoUpdate.Controller
{
            /// <summary>
    /// Checks for an update and downloads it if one is available.
    /// </summary>
    internal class FeedListener
    {
        /// <summary>
        /// After this many failed automatic requests (4xx other than Gone, or a 200 whose body
        /// cannot be loaded) no further feed request is made until the count is reset by a 200 that
        /// loads or by a 304.
        /// </summary>
        private const Int32 MAXIMUMERRORS = 10;
        /// <summary>
        /// After this many automatic 410 Gone answers no further feed request is made; the count is
        /// reset by any 200 or 304.
        /// </summary>
        private const Int32 MAXIMUMGONES = 3;
        /// <summary>
        /// Caps the chain of redirects followed within and across calls; reaching it resets the
        /// count to zero and skips one request, so the next call starts a fresh chain.
        /// </summary>
        private const Int32 MAXIMUMREDIRECTIONS = 5;
        /// <summary>
        /// All timestamps are stored in the registry with this format, so a stored value
        /// round-trips through DateTime.Parse; it carries no time zone, and the values written are
        /// UTC.
        /// </summary>
        private const String DATEFORMAT = "yyyy-MM-dd HH:mm:ss";
        private ServerResponse m_lastResponse = null;
        private ServerClient m_parent;

        /// <summary>
        /// Number of errors during requests
        /// </summary>
        public Int32 ErrorCount { get { return Int32.Parse(m_parent.GetRegistryValue("FeedErrorCount", "0")); } set { m_parent.SetRegistryValue("FeedErrorCount", value.ToString()); } }

        /// <summary>
        /// File name of feed on hard disk
        /// </summary>
        public String FileName { get { return m_parent.GetRegistryValue("FeedFileName", string.Empty); } set { m_parent.SetRegistryValue("FeedFileName", value); } }

        /// <summary>
        /// Number of invocations of this assembly request with Status "Gone"
        /// </summary>
        public Int32 GoneCount { get { return Int32.Parse(m_parent.GetRegistryValue("GoneCount", "0")); } set { m_parent.SetRegistryValue("GoneCount", value.ToString()); } }

        /// <summary>
        /// Last request
        /// </summary>
        public DateTime LastRequest { get { return DateTime.Parse(m_parent.GetRegistryValue("FeedLastRequest", DateTime.MinValue.ToString(DATEFORMAT))); } set { m_parent.SetRegistryValue("FeedLastRequest", value.ToString(DATEFORMAT)); } }

        /// <summary>
        /// Modification date of the feed file according to header field 'Last-Modified' of response
        /// </summary>
        public DateTime LastModified { get { return DateTime.Parse(m_parent.GetRegistryValue("FeedLastModified", DateTime.MinValue.ToString(DATEFORMAT))); } set { m_parent.SetRegistryValue("FeedLastModified", value.ToString(DATEFORMAT)); } }

        /// <summary>
        /// Last response received
        /// </summary>
        public ServerResponse LastResponse { get { return m_lastResponse; } set { m_lastResponse = value; } }

        /// <summary>
        /// Number of invocations of this assembly request with a redirection status code
        /// </summary>
        public Int32 RedirectionCount { get { return Int32.Parse(m_parent.GetRegistryValue("FeedRedirectionCount", "0")); } set { m_parent.SetRegistryValue("FeedRedirectionCount", value.ToString()); } }

        /// <summary>
        /// Application status returned by server
        /// </summary>
        public String Status { get { return m_parent.GetRegistryValue("FeedStatus", "OK"); } set { m_parent.SetRegistryValue("FeedStatus", value); } }

        /// <summary>
        /// URL of feed
        /// </summary>
        public String URL { get { return m_parent.GetRegistryValue("FeedURL", "https://feeds.vendor.example/feeds/" + m_parent.ProductCode); } set { m_parent.SetRegistryValue("FeedURL", value); } }

        /// <summary>
        /// Creates an instance of update listener.
        /// </summary>
        public FeedListener(ServerClient parent)
        {
            // 1) Initialize
            this.m_parent = parent;

            // 2) Restore last server response from hard disk 
            this.LoadLastResponse();
        }

        #region Private Procedures

        /// <summary>
        /// Restores the last feed from WorkDirectory: the file is encrypted with ProductCode as key
        /// and compressed, so it is decrypted first, then decompressed, then read as JSON. Returns
        /// false when no file exists or any step throws, and leaves the previous m_lastResponse and
        /// Status untouched in that case.
        /// </summary>
        private Boolean LoadLastResponse()
        {
            try
            {
                // 1) Deserialize latest response
                if (File.Exists(Path.Combine(m_parent.WorkDirectory, this.FileName)))
                {
                    // Decryption must come before decompression, because the file holds encrypted
                    // compressed bytes; swapping the two calls cannot read a stored feed.
                    using (MemoryStream ms = new MemoryStream(Compression.DecompressBytes(Cryption.DecryptBytes(File.ReadAllBytes(Path.Combine(m_parent.WorkDirectory, this.FileName)), this.m_parent.ProductCode))))
                    {
                        DataContractJsonSerializer dcjs = new DataContractJsonSerializer(typeof(ServerResponse));
                        this.m_lastResponse = (ServerResponse)dcjs.ReadObject(ms);
                        // The server's application status is copied into the registry, so a feed
                        // saying "Gone" stops all later requests through the check in
                        // DownloadUpdateFeed.
                        this.Status = this.m_lastResponse.Status;
                        m_parent.Logger.Info("Letzter Feed erfolgreich geladen.");
                        return true;
                    }
                }
                else
                {
                    m_parent.Logger.Info("Keinen Feed auf der Festplatte gefunden.");
                    return false;
                }
            }
            catch (Exception e)
            {
                m_parent.Logger.Error(e);
                return false;
            }
        }

        #endregion Private Procedures

        /// <summary>
        /// Download update feed from DranoNia server
        /// <param name="automaticCheck">Indicates if feed is requested automatically or on user request. 
        /// The error and gone count is increased in case of requests to the server if value is true;
        /// the method retries to download in case of temporary or permanent redirections and counts them either way</param>
        /// </summary>
        public Boolean DownloadUpdateFeed(Boolean automaticCheck)
        {
            HttpWebRequest httpRequest = null;
            String previousURL = string.Empty;
            DateTime previousLastModified = DateTime.MinValue;
            String oldFeedFileName = String.Empty;

            try
            {
                // 1) Exit loop after MAXIMUMREDIRECTIONS times to avoid cascading loops in case of wrong server config
                if (this.RedirectionCount >= FeedListener.MAXIMUMREDIRECTIONS)
                {
                    m_parent.Logger.Info("RedirectionCount (" + this.RedirectionCount.ToString() + ") >= MAXIMUMREDIRECTIONS - Keine weitere Feed-Abfrage.");
                    this.RedirectionCount = 0;
                    return false;
                }

                // 2) Do not check for an updated update feed if Status 'Gone' is returned by server
                if ((this.Status == "Gone") || (this.ErrorCount >= FeedListener.MAXIMUMERRORS) || (this.GoneCount >= FeedListener.MAXIMUMGONES))
                {
                    m_parent.Logger.Info("Status (" + this.Status + ") == Gone oder ErrorCount (" + this.ErrorCount.ToString() + ") >= MAXIMUMERRORS oder GoneCount (" + this.GoneCount.ToString() + ") >= MAXIMUMGONES - Keine weitere Feed-Abfrage.");
                    return false;
                }

                // 3) Initialize HTTP web request
                httpRequest = (HttpWebRequest)WebRequest.Create(this.URL);
                // Redirects are handled by hand so that each hop can be counted against
                // MAXIMUMREDIRECTIONS and a permanent move can be stored as the new URL.
                httpRequest.AllowAutoRedirect = false;
                httpRequest.KeepAlive = false;
                httpRequest.UserAgent = m_parent.UserAgent;
                // A Last-Modified in the future would make the server answer 304 forever, so it is
                // dropped and the full feed is requested again.
                if (this.LastModified > DateTime.UtcNow)
                    this.LastModified = DateTime.MinValue;
                // DateTime.MinValue here means no stored date, so the first request fetches the
                // whole feed.
                httpRequest.IfModifiedSince = this.LastModified;

                m_parent.Logger.Debug("Feed-URL: " + this.URL);
                m_parent.Logger.Debug("UserAgent: " + httpRequest.UserAgent);
                m_parent.Logger.Info("LastModified: " + httpRequest.IfModifiedSince.ToString());

                // 4) Get HTTP response from server
                using (HttpWebResponse httpResponse = this.GetHttpResponse(httpRequest))
                {
                    m_parent.Logger.Info("Status-Code von Server: " + httpResponse.StatusCode.ToString());

                    // 5) Increment error and gone count in case of an error and if call is not triggered by user
                    if (httpResponse.StatusCode >= HttpStatusCode.BadRequest &&
                        httpResponse.StatusCode < HttpStatusCode.InternalServerError &&
                        automaticCheck)
                    {
                        if (httpResponse.StatusCode == HttpStatusCode.Gone)
                        {
                            // The logged value is read before the increment, so it shows the old
                            // count.
                            m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - GoneCount erhöht, neuer Wert " + this.GoneCount.ToString());
                            this.GoneCount++;
                        }
                        else
                        {
                            m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - ErrorCount erhöht, neuer Wert " + this.ErrorCount.ToString());
                            this.ErrorCount++;
                        }
                    }

                    // 6) Increment redirection count in case of a temporary or permanent redirection, also on user request, as it ends the redirection loop
                    if (httpResponse.StatusCode == HttpStatusCode.MovedPermanently ||
                        httpResponse.StatusCode == HttpStatusCode.Found ||
                        httpResponse.StatusCode == HttpStatusCode.SeeOther ||
                        httpResponse.StatusCode == HttpStatusCode.TemporaryRedirect ||
                        httpResponse.StatusCode == (HttpStatusCode)308)
                    {
                        m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - RedirectionCount erhöht, neuer Wert " + this.RedirectionCount.ToString());
                        this.RedirectionCount++;
                    }

                    // 7) Process HTTP response and increase redirection count if required
                    switch ((Int32)httpResponse.StatusCode)
                    {
                        // Each case returns, so no case falls through into the next.
                        case 200: // OK 
                            // 7.1) Reset counter vars
                            this.RedirectionCount = 0;
                            this.GoneCount = 0;

                            // 7.2) Store feed in temporary file.
                            oldFeedFileName = this.FileName;
                            using (MemoryStream ms = new MemoryStream())
                            {
                                // A random name, under which the feed is written inside
                                // WorkDirectory. The old name is kept in oldFeedFileName so
                                // it can be restored if the new feed does not load.
                                this.FileName = Path.GetRandomFileName();
                                httpResponse.GetResponseStream().CopyTo(ms);
                                File.WriteAllBytes(Path.Combine(m_parent.WorkDirectory, this.FileName), ms.ToArray());

                                // 7.3) Load feed from temporary file and check if successfully loaded
                                if (this.LoadLastResponse() == true)
                                {
                                    // Stored only after a successful load, so a feed that failed
                                    // to parse is requested again in full next time rather than
                                    // answered with 304.
                                    this.LastModified = httpResponse.LastModified;

                                    // 7.5) Remove old feed file
                                    if (File.Exists(Path.Combine(m_parent.WorkDirectory, oldFeedFileName)))
                                        File.Delete(Path.Combine(m_parent.WorkDirectory, oldFeedFileName));

                                    // 7.6) Reset counter vars
                                    this.ErrorCount = 0;

                                    m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - LastModified = " + this.LastModified.ToString() + ", Feed erfolgreich geladen.");
                                    return true; // 7.7) Finally exit as new feed has been successfully loaded
                                }
                                else
                                {
                                    if (File.Exists(Path.Combine(m_parent.WorkDirectory, this.FileName)))
                                        File.Delete(Path.Combine(m_parent.WorkDirectory, this.FileName));
                                    // Points FileName back at the last good file, which
                                    // LoadLastResponse has left in m_lastResponse.
                                    this.FileName = oldFeedFileName;
                                    if (automaticCheck)
                                        this.ErrorCount++;
                                    m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - Feed nicht erfolgreich geladen.");
                                    return false;
                                }
                            }

                        case 304: // NotModified                   
                            // 8.1) Reset counter vars
                            this.ErrorCount = 0;
                            this.GoneCount = 0;
                            this.RedirectionCount = 0;
                            m_parent.Logger.Info("StatusCode " + httpResponse.StatusCode.ToString() + " - Kein Feed-Update vorhanden.");
                            return true; // 8.2) Exit as feed has not been changed since last request
                                    
                        case 301: // MovedPermanently
                        case 308: // Permanent Redirect
                            // 8.3) Backup URL and LastModified properties
                            previousLastModified = this.LastModified;
                            previousURL = this.URL;

                            // A new location may have a different modification history, so the
                            // first request there must not send the old If-Modified-Since.
                            this.LastModified = DateTime.MinValue;
                            // Stored before the recursive call, so the nested call requests the
                            // new location. On a permanent move the new URL is kept when the
                            // nested call succeeds.
                            this.URL = httpResponse.Headers[HttpResponseHeader.Location];
                            // Closed before the recursion so that each nested request does not
                            // keep a connection open.
                            httpResponse.Close();
                                        
                            m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Dauerhafte Umleitung auf " + this.URL);

                            // 8.4) Follow permanent redirection
                            if (this.DownloadUpdateFeed(automaticCheck))
                            {
                                m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Dauerhafte Umleitung bestätigt.");
                                return true; // 8.5) Accept inspite of repeated call
                            }
                            else
                            {
                                // Restores the registry values saved before the redirect, so a
                                // failed target never replaces a working feed URL.
                                this.URL = previousURL;
                                this.LastModified = previousLastModified;
                                m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Dauerhafte Umleitung rückgängig gemacht.");
                                return false; // 8.6) Keep old settings in case of a negative acknowledgement
                            }

                        case 302: // Found
                        case 303: // SeeOther
                        case 307: // TemporaryRedirect
                            // 8.7) Backup URL and LastModified properties
                            previousLastModified = this.LastModified;
                            previousURL = this.URL;
                            this.URL = httpResponse.Headers[HttpResponseHeader.Location];
                            this.LastModified = DateTime.MinValue;
                            httpResponse.Close();

                            m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Temporäre Umleitung auf " + this.URL);

                            // 8.8) Follow temporary redirection
                            if (this.DownloadUpdateFeed(automaticCheck))
                            {
                                // A temporary redirect is only followed once. The stored URL goes
                                // back to the original and LastModified is cleared, because the
                                // date came from the redirect target and must not be sent to the
                                // original URL.
                                this.URL = previousURL;
                                this.LastModified = DateTime.MinValue;
                                m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Temporäre Umleitung hat funktioniert.");
                                return true; // 8.9) Accept inspite of repeated call to new url
                            }
                            else
                            {
                                this.URL = previousURL;
                                this.LastModified = previousLastModified;
                                m_parent.Logger.Debug("StatusCode " + httpResponse.StatusCode.ToString() + " - Temporäre Umleitung hat nicht funktioniert.");
                                return false; // 8.10) Keep old settings in case of a negative acknowledgement
                            }

                        // All other codes, including 4xx and 5xx, fail without touching the stored
                        // feed.
                        default:
                            return false; // 8.11) Do nothing in case of Forbidden, BadRequest or even Conflict           		
                    }
                }
            }
            catch (Exception e)
            {
                // Network failures that are not protocol errors (DNS, timeout, TLS) end up here
                // and raise no counter.
                m_parent.Logger.Error(e);
                return false;
            }
            finally
            {
                // 9) Store timestamp of last request
                this.LastRequest = DateTime.UtcNow;
            }
        }
        #region Private Procedures
        /// <summary>
        /// Returns HTTP response
        /// <param name="request">The request being sent.</param>
        /// </summary>
        private HttpWebResponse GetHttpResponse(HttpWebRequest request)
        {
            // GetResponse throws a WebException for any 4xx or 5xx answer; a protocol error that
            // carries a response is returned like any other so the caller can act on its status
            // code.
            try
            {
                return (HttpWebResponse)request.GetResponse();
            }
            catch (WebException we)
            {
                if (we.Response != null && we.Status == WebExceptionStatus.ProtocolError)
                    return (HttpWebResponse)we.Response;
                else
                    throw we;
            }
        }
        #endregion

        /// <summary>
        /// Get all free updates
        /// <returns>An array of releases that are free to install</returns>
        /// </summary>
        public ServerResponse.Release[] GetFreeUpdates()
        {
            ServerResponse.Release[] freeUpdates = new ServerResponse.Release[0];

            try
            {
                // 1) Check if an feed was loaded
                if (this.m_lastResponse == null)
                    return freeUpdates;

                // 2) Fetch all free update releases and sort by version number
                freeUpdates = Array.FindAll(this.m_lastResponse.Releases, release => (Version.Parse(release.VersionNumber) > this.m_parent.ProductVersion &&
                                                                                        ((DateTime.Parse(release.CreationTime).Year < this.m_parent.MaintenanceEnd.Year) ||
                                                                                        ((DateTime.Parse(release.CreationTime).Year == this.m_parent.MaintenanceEnd.Year) &&
                                                                                         (DateTime.Parse(release.CreationTime).Month <= this.m_parent.MaintenanceEnd.Month)))));
                if (freeUpdates.Length > 0)
                {
                    m_parent.Logger.Info(freeUpdates.Length.ToString() + " verfügbare Gratis-Updates gefunden.");
                    // Sorted by parsed Version, so 1.10 comes after 1.9, which plain string order
                    // would not do.
                    return freeUpdates.OrderBy(release => Version.Parse(release.VersionNumber))
                                      .ToArray();
                }
                else
                    return freeUpdates;
            }
            catch (Exception e)
            {
                // A single VersionNumber or CreationTime that cannot be parsed makes FindAll throw
                // and returns the empty array for the whole feed.
                m_parent.Logger.Error(e);
                return freeUpdates;

            }
        }

        /// <summary>
        /// Get latest free update
        /// <returns>The latest release that is free to install</returns>
        /// </summary>
        public ServerResponse.Release GetLatestFreeUpdate()
        {
            ServerResponse.Release[] releases = null;

            try
            {
                // 1) Check if an update is available
                releases = this.GetFreeUpdates();
                if (releases.Length > 0)
                    return releases
                        .OrderBy(release => release.CreationTime)
                        .Last();
                else
                    return null;
            }
            catch (Exception e)
            {
                m_parent.Logger.Error(e);
                return null;
            }
        }

        /// <summary>
        /// Get latest paid update
        /// <returns>The latest release that is not free to install</returns>
        /// </summary>
        public ServerResponse.Release GetLatestPaidUpdate()
        {
            ServerResponse.Release[] releases = null;

            try
            {
                // 1) Check if an update is available
                releases = this.GetPaidUpdates();
                if (releases.Length > 0)
                    return releases
                        .OrderBy(release => release.CreationTime)
                        .Last();
                else
                    return null;
            }
            catch (Exception e)
            {
                m_parent.Logger.Error(e);
                return null;
            }
        }

        /// <summary>
        /// Get all paid updates
        /// <returns>An array of releases that are not free to install</returns>
        /// </summary>
        public ServerResponse.Release[] GetPaidUpdates()
        {
            ServerResponse.Release[] paidUpdates = new ServerResponse.Release[0];

            try
            {
                // 1) Check if an feed was loaded
                if (this.m_lastResponse == null)
                    return paidUpdates;

                // 2) Fetch all paid update releases and sort by version number
                paidUpdates = Array.FindAll(this.m_lastResponse.Releases, release => (Version.Parse(release.VersionNumber) > this.m_parent.ProductVersion &&
                                                                                       ((DateTime.Parse(release.CreationTime).Year > this.m_parent.MaintenanceEnd.Year) ||
                                                                                       ((DateTime.Parse(release.CreationTime).Year == this.m_parent.MaintenanceEnd.Year) &&
                                                                                        (DateTime.Parse(release.CreationTime).Month > this.m_parent.MaintenanceEnd.Month)))));
                if (paidUpdates.Length > 0)
                {
                    m_parent.Logger.Info(paidUpdates.Length.ToString() + " verfügbare Updates gefunden.");
                    return paidUpdates.OrderBy(release => Version.Parse(release.VersionNumber))
                                      .ToArray();
                }
                else
                    return paidUpdates;
            }
            catch (Exception e)
            {
                m_parent.Logger.Error(e);
                return paidUpdates;

            }
        }
    }
}
