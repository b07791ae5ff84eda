/*
 * Describes an update server's reply for data-contract serialization. The serializer fills the
 * private fields through their DataMember names, and the public properties read and write those
 * same fields. The data-annotation attributes record expected formats and limits, but nothing here
 * applies them; only Interval limits its own value, when read. Releases holds one nested Release
 * record per available build.
 */
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace DranoNia.AutoUpdate.Model
{
    [DataContract]
    public class ServerResponse
    {
        [DataMember(Name ="version")]
        [RegularExpression(@"^[0-9]+\.[0-9]+$")] // version "X.X"
        private string m_version;
        [DataMember(Name = "status")]
        [RegularExpression(@"(OK|Gone)")] // status "OK" | "Gone"
        private string m_status;
        [DataMember(Name = "interval")]
        [Range(1,365)] // interval entre 1 et 365
        private int m_interval;
        [DataMember(Name = "releases")]
        private Release[] m_releases;
        [DataMember(Name = "advertisement")]
        [StringLength(4096)] // longueur 0 à 4096 caractères - 4ko
        private string m_advertisement;
        
        #region Properties

        public string Version { get => m_version; set => m_version = value; }
        public string Status { get => m_status; set => m_status = value; }
        /// <summary>
        /// Clamps on read, so a received 0 reads as 1 and 400 reads as 365. The setter stores any
        /// value unchanged.
        /// </summary>
        public int Interval { get => m_interval<1?1: m_interval>365?365: m_interval; set => m_interval = value; }
        public Release[] Releases { get => m_releases; set => m_releases = value; }
        public string Advertisement { get => m_advertisement; set => m_advertisement = value; }
        #endregion

        [DataContract]
        public class Release
        {
            [DataMember(Name = "versionNumber")]
            [RegularExpression(@"^[0-9]+(\.[0-9]+){3}$")]
            // version "X.X.X.X"
            private string m_versionNumber;
            /// <summary>
            /// Stays text and is never parsed here; the pattern expects a date and time in the
            /// format given below.
            /// </summary>
            [DataMember(Name = "creationTime")]
            [RegularExpression(@"^[0-9]{4}(-[0-9]{2}){2} [0-9]{2}(:[0-9]{2}){2}$")]
            // date "yyyy-MM-dd HH:mm:ss"
            private string m_creationTime;
            /// <summary>
            /// The 500000000 upper bound fits in an int; Range only declares the limit and does not
            /// enforce it here.
            /// </summary>
            [DataMember(Name = "fileSize")]
            [Range(1, 500000000)] // taille de fichier de 1 octets à 500mo
            private int m_fileSize;
            [DataMember(Name = "releaseNotes")]
            [StringLength(2048)] // longueur 0 à 2048 caractères - 2ko
            private string m_releaseNotes;
            [DataMember(Name = "downloadURL")]
            [RegularExpression(@"^https?:\/\/")] // url "https" ou "http"
            private string m_downloadURL;

            #region Properties

            public string VersionNumber { get => m_versionNumber; set => m_versionNumber = value; }
            public string CreationTime { get => m_creationTime; set => m_creationTime = value; }
            public int FileSize { get => m_fileSize; set => m_fileSize = value; }
            public string ReleaseNotes { get => m_releaseNotes; set => m_releaseNotes = value; }
            public string DownloadURL { get => m_downloadURL; set => m_downloadURL = value; }

            #endregion
        }
    }
}
