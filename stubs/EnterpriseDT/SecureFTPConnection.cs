// Stand-in for EnterpriseDT.Net.Ftp FTPConnection/SecureFTPConnection: uploads for real, FTP through FtpWebRequest and SFTP through SSH.NET.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using EnterpriseDT.Net.Ssh;
using EnterpriseDT.Util.Debug;
using Renci.SshNet;

namespace EnterpriseDT.Net.Ftp
{
    /// <summary>Holds the process-wide log settings: LogFile names a text file that gets one line per event up to LogLevel.</summary>
    public class FTPConnection
    {
        public static LogLevel LogLevel { get; set; } = LogLevel.OFF;
        public static string LogFile { get; set; }

        internal static void Log(LogLevel level, string message)
        {
            if (level == LogLevel.OFF || level > LogLevel || string.IsNullOrEmpty(LogFile)) return;
            try
            {
                File.AppendAllText(LogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) +
                                            " " + level.ToString().ToUpperInvariant() + " " + message + Environment.NewLine);
            }
            catch (IOException) { }                // a log that cannot be written does not stop the transfer
            catch (UnauthorizedAccessException) { }
        }
    }

    /// <summary>
    /// Connect, change directory, upload, close. FTP: every command is one FtpWebRequest with the
    /// connection's credentials (Connect checks the login with a PWD request; ChangeWorkingDirectory
    /// checks the folder with a directory listing). SFTP: an SSH.NET SftpClient with password login
    /// (any host key is accepted). The licence properties, AutoLogin (login always happens at Connect),
    /// the SSH algorithm preferences and the key passphrase (no key file is used) are stored only.
    /// </summary>
    public class SecureFTPConnection : FTPConnection, IDisposable
    {
        private SftpClient sftp;
        private bool ftpConnected;
        private string ftpDirectory = "";        // relative to the login directory, or absolute when it starts with "/"

        public string LicenseOwner { get; set; }
        public string LicenseKey { get; set; }
        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public bool AutoLogin { get; set; } = true;
        public FileTransferProtocol Protocol { get; set; } = FileTransferProtocol.FTP;
        public FTPTransferType TransferType { get; set; } = FTPTransferType.BINARY;
        public FTPConnectMode ConnectMode { get; set; } = FTPConnectMode.PASV;
        public SSHCipherAlgorithm PreferredCipherAlgorithms { get; set; }
        public SSHKeyExchangeMethod PreferredKeyExchangeMethods { get; set; }
        public string ClientPrivateKeyPassphrase { get; set; }

        private int Port => ServerPort > 0 ? ServerPort : (Protocol == FileTransferProtocol.SFTP ? 22 : 21);

        public void Connect()
        {
            if (string.IsNullOrEmpty(ServerAddress)) throw new InvalidOperationException("ServerAddress is not set.");
            Log(LogLevel.Information, "Connecting to " + ServerAddress + ":" + Port + " (" + Protocol + ") as " + UserName);
            try
            {
                if (Protocol == FileTransferProtocol.SFTP)
                {
                    sftp = new SftpClient(ServerAddress, Port, UserName ?? "", Password ?? "");
                    sftp.Connect();
                }
                else
                {
                    ftpDirectory = "";
                    Send(WebRequestMethods.Ftp.PrintWorkingDirectory, "", null);
                    ftpConnected = true;
                }
            }
            catch (Exception ex)
            {
                Log(LogLevel.Error, "Connect failed: " + ex.Message);
                Close();
                throw;
            }
            Log(LogLevel.Information, "Connected");
        }

        public void ChangeWorkingDirectory(string directory)
        {
            Log(LogLevel.Information, "Changing directory to " + directory);
            try
            {
                if (Protocol == FileTransferProtocol.SFTP)
                {
                    Sftp.ChangeDirectory(directory);
                }
                else
                {
                    CheckFtp();
                    string target = Combine(ftpDirectory, directory);
                    Send(WebRequestMethods.Ftp.ListDirectory, target.TrimEnd('/') + "/", null);
                    ftpDirectory = target;
                }
            }
            catch (Exception ex)
            {
                Log(LogLevel.Error, "Change directory failed: " + ex.Message);
                throw;
            }
        }

        /// <summary>Uploads a local file to the remote name (relative to the working directory), replacing it.</summary>
        public void UploadFile(string localPath, string remoteFile)
        {
            Log(LogLevel.Information, "Uploading " + localPath + " to " + remoteFile + " (" + TransferType + ")");
            try
            {
                if (Protocol == FileTransferProtocol.SFTP)
                {
                    using (var input = File.OpenRead(localPath)) Sftp.UploadFile(input, remoteFile, true);
                }
                else
                {
                    CheckFtp();
                    Send(WebRequestMethods.Ftp.UploadFile, Combine(ftpDirectory, remoteFile), localPath);
                }
            }
            catch (Exception ex)
            {
                Log(LogLevel.Error, "Upload failed: " + ex.Message);
                throw;
            }
            Log(LogLevel.Information, "Uploaded " + new FileInfo(localPath).Length + " bytes");
        }

        public void Close()
        {
            bool wasOpen = sftp != null || ftpConnected;
            if (sftp != null)
            {
                if (sftp.IsConnected) sftp.Disconnect();
                sftp.Dispose();
                sftp = null;
            }
            ftpConnected = false;
            if (wasOpen) Log(LogLevel.Information, "Closed");
        }

        public void Dispose() { Close(); }

        // ------------------------------------------------------------ helpers

        private SftpClient Sftp
        {
            get
            {
                if (sftp == null || !sftp.IsConnected) throw new InvalidOperationException("Not connected.");
                return sftp;
            }
        }

        private void CheckFtp()
        {
            if (!ftpConnected) throw new InvalidOperationException("Not connected.");
        }

        private static string Combine(string directory, string name)
        {
            if (name.StartsWith("/", StringComparison.Ordinal) || directory.Length == 0) return name;
            return directory.TrimEnd('/') + "/" + name;
        }

        /// <summary>One FTP command; the path is relative to the login directory unless it starts with "/".</summary>
        private void Send(string method, string path, string uploadFrom)
        {
            string escaped = string.Join("/", path.Split('/').Select(Uri.EscapeDataString));
            if (path.StartsWith("/", StringComparison.Ordinal)) escaped = "%2F" + escaped.Substring(1);
            var request = (FtpWebRequest)WebRequest.Create("ftp://" + ServerAddress + ":" + Port + "/" + escaped);
            request.Method = method;
            request.Credentials = new NetworkCredential(UserName ?? "anonymous", Password ?? "");
            request.UseBinary = TransferType == FTPTransferType.BINARY;
            request.UsePassive = ConnectMode == FTPConnectMode.PASV;
            request.KeepAlive = false;
            if (uploadFrom != null)
            {
                using (var input = File.OpenRead(uploadFrom))
                using (var output = request.GetRequestStream())
                    input.CopyTo(output);
            }
            using (var response = (FtpWebResponse)request.GetResponse())
            {
                Log(LogLevel.Debug, method + " " + path + ": " + response.StatusDescription?.Trim());
                if (method == WebRequestMethods.Ftp.ListDirectory)
                    using (var reader = new StreamReader(response.GetResponseStream())) reader.ReadToEnd();
            }
        }
    }
}
