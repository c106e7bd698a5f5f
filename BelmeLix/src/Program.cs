/*
 * Console entry point that maps exactly ten positional arguments onto one backup run, prints the
 * outcome and waits for a key before exiting.
 */
using System;
using System.Threading.Tasks;

namespace BelmeLix
{
    internal class Program
    {
        private static async Task Main(string[] args)
        {
            // The order is folder, database, server, login, password, license, only-save flag,
            // access key, secret, region.
            if (args.Length != 10)
            {
                Console.WriteLine("Please buy a license to use this utility.");
                return;
            }

            try
            {
                Console.WriteLine("Starting Backup Task");

                await BackupHelper.TakeBackup(args[0], args[1], args[2], args[3], args[4],
                    args[5], args[6].ToLower() == "true", args[7], args[8], args[9]);

                Console.WriteLine("Backup completed successfully");
            }
            catch (Exception e)
            {
                // Only the message is shown, and execution continues to the key prompt.
                Console.WriteLine(e.Message);
            }

            // Hold the console so it doesn't close.
            Console.WriteLine("Press any key to exit");
            Console.ReadKey();
        }
    }
}
