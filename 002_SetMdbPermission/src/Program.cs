/*
 * Grants the local "Users" group full control of two files in the Datas folder, Modify on Datas,
 * and full control of the executable's own folder. Each step reads the current ACL, adds one rule
 * and writes the whole ACL back, so existing entries stay.
 */
using System.Security.AccessControl;
using System.IO;
using System.Reflection;

namespace SetMdbPermission
{
    class Program
    {
        static void Main(string[] args)
        {
            string Exepath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string FileName;
            FileSecurity FileSecurity;
            // Paths are joined with a backslash, Windows-style; a missing file throws and ends
            // Main before the folder rules run.
            FileName = Exepath + @"\Datas\log2.mdb";
            FileSecurity = File.GetAccessControl(FileName);
            FileSecurity.AddAccessRule(new FileSystemAccessRule("Users",FileSystemRights.FullControl, AccessControlType.Allow));
            File.SetAccessControl(FileName, FileSecurity);
            FileName = Exepath + @"\Datas\tmp.cer";
            FileSecurity = File.GetAccessControl(FileName);
            FileSecurity.AddAccessRule(new FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow));
            File.SetAccessControl(FileName, FileSecurity);
            FileName = Exepath + @"\Datas\tmp.cer";
            FileSecurity = File.GetAccessControl(FileName);
            FileSecurity.AddAccessRule(new FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow));
            File.SetAccessControl(FileName, FileSecurity);
            FileName = Exepath;
            AddDirectorySecurity(FileName + @"\Datas","Users",FileSystemRights.Modify, AccessControlType.Allow);
            AddDirectorySecurity(FileName,"Users",FileSystemRights.FullControl, AccessControlType.Allow);

        }
        /// <summary>
        /// With no inheritance flags given, the rule covers only the folder itself, not its files
        /// or subfolders.
        /// </summary>
        public static void AddDirectorySecurity(string FileName, string Account, FileSystemRights Rights, AccessControlType ControlType)
        {
            DirectoryInfo dInfo = new DirectoryInfo(FileName);

            DirectorySecurity dSecurity = dInfo.GetAccessControl();
            dSecurity.AddAccessRule(new FileSystemAccessRule(Account, Rights,ControlType));
            dInfo.SetAccessControl(dSecurity);
        }
    }
}
