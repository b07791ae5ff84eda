using System;
using System.IO;                   // .NET Framework 4.5
using System.Linq;
using System.Security.Cryptography; // pour crypter - décrypter
using System.Security.Cryptography.Pkcs; // pour vérifier la signature Authenticode
using System.Security.Cryptography.X509Certificates; // pour vérifié les certificats

namespace DranoNia.AutoUpdate.Controller
{

    internal static class Cryption

    {
        private const string CRYPTOKEY = "CRYPTO_KEY_PLACEHOLDER";
        private const string PUBLICKEY = "3082010A028201010098ACFE3107133071724CBAF1BC8253C597861D47874832B18E6C6C8C17E86537EAA3C00FDBE327EDAEF316DD792C8A14885AB14FFBDDFE4C115F385FD2C76934705A7741C7FE870E11DE3616088B9F308E23F927876ECEC3520CE4F191D18C3543185161BDD39A9736E5FDEDC958DB4FDDA15883E917EB28A3417F23F2548BAB649FEE003DD15D5EAE417A67976726CAD1E446C9A9D69DD0331B488CDD8886AAFCC26821304407C8BFA96CB7022DB6B229602AD1063CA22721AC01F2A51200D53AC041CB100ECD8A3ED6B5A7E48FF24708BACA378180F22A912D945F7C65C73049BB0F21372719A2AA1B8958D413D3B8A79B172855DA4294C09F47F6C80E4AA70203010001";

        #region Certificate

        /// <summary>
        /// Vérifier le fichier et sa valeur de signature
        /// </summary>
        /// <param name="filePath">Fichier à comparer</param>
        public static bool CheckCertificate(string filePath)
        {

            X509Certificate certificate = null;

            try
            {
                // on utilise la class X509 de la 'System.Security'
                certificate = X509Certificate.CreateFromSignedFile(filePath);
                // Le certificat ne fait que nommer le signataire : sa signature doit aussi couvrir le fichier tel qu'il est
                return certificate.GetPublicKeyString() == PUBLICKEY && CheckSignature(filePath, certificate);
            }
            catch (Exception ex)
            {
                throw ex;
            }


        }

        /// <summary>
        /// Vérifier la signature Authenticode : le bloc PKCS #7 de la table des certificats doit être signé par ce certificat,
        /// sur le condensé du fichier sans la somme de contrôle, l'entrée et la table des certificats
        /// </summary>
        /// <param name="filePath">Fichier signé</param>
        /// <param name="certificate">Certificat du signataire</param>
        private static bool CheckSignature(string filePath, X509Certificate certificate)
        {
            byte[] file = File.ReadAllBytes(filePath);
            int optionalHeader = BitConverter.ToInt32(file, 0x3C) + 24; // signature PE (4) + en-tête COFF (20)
            int checkSum = optionalHeader + 64;
            int certEntry = optionalHeader + (BitConverter.ToUInt16(file, optionalHeader) == 0x20B ? 144 : 128); // PE32+ : PE32
            int certTable = BitConverter.ToInt32(file, certEntry);
            int certSize = BitConverter.ToInt32(file, certEntry + 4);

            // WIN_CERTIFICATE : dwLength, wRevision, wCertificateType, puis le bloc PKCS #7
            SignedCms signedCms = new SignedCms();
            signedCms.Decode(file.Skip(certTable + 8).Take(BitConverter.ToInt32(file, certTable) - 8).ToArray());
            signedCms.CheckSignature(true); // CryptographicException si la signature est fausse
            SignerInfo signer = signedCms.SignerInfos[0];
            if (!signer.Certificate.Equals(certificate))
                return false;

            using (HashAlgorithm hash = HashAlgorithm.Create(signer.DigestAlgorithm.FriendlyName))
            {
                hash.TransformBlock(file, 0, checkSum, null, 0);
                hash.TransformBlock(file, checkSum + 4, certEntry - checkSum - 4, null, 0);
                hash.TransformBlock(file, certEntry + 8, certTable - certEntry - 8, null, 0);
                hash.TransformFinalBlock(file, certTable + certSize, file.Length - certTable - certSize);
                // SpcIndirectDataContent se termine par le condensé signé du fichier
                byte[] content = signedCms.ContentInfo.Content;
                return content.Skip(content.Length - hash.Hash.Length).SequenceEqual(hash.Hash);
            }
        }
        #endregion

        #region Encrypt/Decrypt AES: AesManaged
        /// <summary>
        ///  Chiffrer un tableau d'octets
        /// </summary>
        /// <param name="rawBytes">Tableau des octets brut</param>
        /// <param name="productCode">Code produit / Clef de cryptage</param>
        public static byte[] EncryptBytes(byte[] rawBytes, string productCode) 
        {

            Aes myAes = null;
            ICryptoTransform encryptor = null; // Transformation des données à chiffrer

            byte[] cryptedBytes = null;
            try
            {
                myAes = Aes.Create();

                // configuration complète de myAes, en dépit de la valeur par défaut
                myAes.KeySize = 256;
                myAes.BlockSize = 128;
                myAes.Mode = CipherMode.CBC;

                // générer une clé
                using (SHA256 sha256 = SHA256.Create())
                    myAes.Key = sha256.ComputeHash(System.Text.Encoding.ASCII.GetBytes(CRYPTOKEY + productCode));

                myAes.Padding = PaddingMode.PKCS7; // de PKCS #7, RFC 5652 (ancien : RFC 3852 voir formule de calcul)
                myAes.GenerateIV(); // Le vecteur d'initialisation aléatoire (pour la première transformation)
                encryptor = myAes.CreateEncryptor(myAes.Key, myAes.IV); // Transformation de Matrice pour le cryptage

                using (MemoryStream encryptedStream = new MemoryStream())
                {
                    using (CryptoStream cryptoStream = new CryptoStream(encryptedStream, encryptor, CryptoStreamMode.Write))
                    {
                        cryptoStream.Write(rawBytes, 0, rawBytes.Length); //  [0] = index, .Length = count
                    }
                    // Le vecteur d'initialisation est écrit au début du tableau chiffré
                    cryptedBytes = new byte[myAes.IV.Length + encryptedStream.ToArray().Length];
                    Array.Copy(myAes.IV, cryptedBytes, myAes.IV.Length);
                    Array.Copy(encryptedStream.ToArray(), 0, cryptedBytes, myAes.IV.Length, encryptedStream.ToArray().Length);
                    return cryptedBytes;
                }


            }
            catch (Exception ex)
            {

                throw ex;
            }
            finally
            {
                encryptor?.Dispose();
                myAes?.Dispose();
            }


        }

        /// <summary>
        ///  Déchiffrer un tableau d'octets
        /// </summary>
        /// <param name="cryptedBytes">Tableau d'octets chiffré</param>
        /// <param name="productCode">Code produit / Clef de cryptage</param>
        public static byte[] DecryptBytes(byte[] cryptedBytes, string productCode)
        {
            Aes myAes = null;
            ICryptoTransform decryptor = null; // Transformation pour le décryptage
            byte[] ivBytes = null; // IV en octets

            try
            {
                myAes = Aes.Create();

                // configuration complète de myAes, en dépit de la valeur par défaut
                myAes.KeySize = 256;
                myAes.BlockSize = 128;
                myAes.Mode = CipherMode.CBC;

                // générer une clé
                using (SHA256 sha256 = SHA256.Create())
                    myAes.Key = sha256.ComputeHash(System.Text.Encoding.ASCII.GetBytes(CRYPTOKEY + productCode));
                myAes.Padding = PaddingMode.PKCS7; // de PKCS #7, RFC 5652 (ancien : RFC 3852 voir formule de calcul)

                //Lecture des octets chiffrés
                // Les 16 premiers octets sont : Le vecteur d'initialisation IV
                ivBytes = new byte[16];
                // recupère le vecteur d'initialisation à partir du cryptage
                Array.Copy(cryptedBytes, ivBytes, 16);
                myAes.IV = ivBytes;

                // Le décryptage : 
                decryptor = myAes.CreateDecryptor(myAes.Key, myAes.IV); // Transformation de Matrice pour le décryptage.

                //  Lecture des octets chiffrés avec vider le flux dans writer
                using (MemoryStream decryptedStream = new MemoryStream())
                {
                    using (CryptoStream cryptoStream = new CryptoStream(decryptedStream, decryptor, CryptoStreamMode.Write))
                    {
                        cryptoStream.Write(cryptedBytes, myAes.IV.Length, cryptedBytes.Length - myAes.IV.Length);
                    }

                    return decryptedStream.ToArray();
                }

            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                decryptor?.Dispose();
                myAes?.Dispose();
            }


        }
        #endregion
    }
}
