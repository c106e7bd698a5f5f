/*
 * Backs up a SQL Server database to a .bak file in a given folder and then, unless told only to
 * save, gzips it, uploads the compressed copy to S3 when a connection is reported, and removes
 * local files. TakeBackup runs these steps in order and calls UploadFile for the upload, while
 * SimplifyName reduces names to letters, digits and underscores. An exception at any step stops
 * the later ones, so files already written stay on disk.
 */
using System;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Amazon;
using Amazon.Runtime;
using Amazon.S3;
using Amazon.S3.Transfer;

namespace BelmeLix
{
    public static class BackupHelper
    {
        public static async Task TakeBackup(string disk, string database, string server, string login, string password,
            string license, bool onlySave, string accessKey, string secret, string region)
        {
            // Trim runs first, so " ab-c " becomes "ab_c"; a second pass through SimplifyName
            // leaves this value unchanged.
            license = SimplifyName(license);
            // create key based on Date
            string dateKey = DateTime.Now.ToString(CultureInfo.InvariantCulture);

            string backupFileName = license + "_db_" + dateKey;
            // The timestamp's slashes, spaces and colons become underscores, so the name holds no
            // path separators; ".bak" is appended after sanitizing so its dot survives.
            backupFileName = SimplifyName(backupFileName) + ".bak";

            if (!Directory.Exists(disk))
            {
                Directory.CreateDirectory(disk);
            }

            string backupBakPath = Path.Combine(disk, backupFileName);
            // Only the extension is replaced; the folder may hold ".bak" in its name.
            string backupZipPath = Path.ChangeExtension(backupBakPath, ".zip");

            // Building through SqlConnectionStringBuilder escapes the values, so a password
            // containing ';' or '=' does not break the string.
            var connectionString = new SqlConnectionStringBuilder
            {
                DataSource = server,
                // Windows authentication only when no SQL Server login is given.
                IntegratedSecurity = string.IsNullOrEmpty(login),
                InitialCatalog = database,
                UserID = login,
                Password = password
            }.ConnectionString;
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                connection.Open();
                // The SQL Server service writes this file, so the path is resolved on the server's
                // machine and must be writable by that service.
                var backup = "BACKUP DATABASE @database TO DISK = @path";
                using (SqlCommand command = new SqlCommand(backup, connection))
                {
                    command.Parameters.AddWithValue("@database", database);
                    command.Parameters.AddWithValue("@path", backupBakPath);
                    await command.ExecuteNonQueryAsync();
                }
            }

            Console.WriteLine(@"Backup file is saved in " + backupBakPath);
            // With onlySave the .bak stays on disk, and compression, upload and deletion are
            // skipped.
            if (onlySave)
            {
                return;
            }

            // Compressing File
            Console.WriteLine(@"Compressing backup file");

            // The output is one GZip stream of the .bak, not a ZIP archive; disposal in reverse
            // order flushes the compressor before the target file closes.
            using (FileStream sourceStream = new FileStream(backupBakPath, FileMode.Open))
            using (FileStream targetStream = File.Create(backupZipPath))
            using (GZipStream compressionStream = new GZipStream(targetStream, CompressionMode.Compress))
            {
                await sourceStream.CopyToAsync(compressionStream);
            }

            Console.WriteLine(@"Backup file is compressed in " + backupZipPath);

            // Check Internet Connection
            Console.WriteLine(@"Checking internet connection");

            // Without a connection the compressed file is kept in the folder for later handling.
            if (InternetAvailability.IsInternetAvailable())
            {
                Console.WriteLine(@"Internet connection is available. Uploading backup file to S3");
                // Upload to AWS S3
                await UploadFile(backupZipPath, license, accessKey, secret, region);
                Console.WriteLine(@"Backup file is uploaded to S3");
                // Delete Backup File Once Uploaded
                File.Delete(backupZipPath);
                Console.WriteLine(@"Zipped backup file is deleted from local disk");
            }
            else
            {
                // Save to Local Disk
                Console.WriteLine(@"No internet connection. Backup file is saved in " + disk);
            }

            // Delete Backup File
            File.Delete(backupBakPath);
            Console.WriteLine(@"Uncompressed backup file is deleted from local disk");
        }


        private static async Task UploadFile(string backupZipPath, string license, string accessKey, string secret,
            string regionName)
        {
            // SimplifyName later turns the date's separators into underscores.
            var dateKey = DateTime.Now.ToString("d/M/yyyy");

            var credentials = new BasicAWSCredentials(accessKey, secret);
            var region = RegionEndpoint.GetBySystemName(regionName);

            using (var client = new AmazonS3Client(credentials, region))
            using (var transferUtility = new TransferUtility(client))
            {
                // The second argument is passed as the bucket name and the license as the object
                // key, so two uploads for one license on one day share a key.
                await transferUtility.UploadAsync(backupZipPath,
                    "businessmanagementbackup/" + SimplifyName(dateKey) + "-pm", SimplifyName(license));
            }
        }

        private static string SimplifyName(this string text)
        {
            // Every character outside ASCII letters and digits becomes one underscore; a null text
            // throws on Trim.
            return Regex.Replace(text.Trim(), "[^a-zA-Z0-9]", "_");
        }
    }
}
