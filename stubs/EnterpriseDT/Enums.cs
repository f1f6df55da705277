// Stand-in for the EnterpriseDT enums the program sets (protocol, transfer type, connect mode, log level, SSH algorithm choices).
using System;

namespace EnterpriseDT.Net.Ftp
{
    public enum FileTransferProtocol { FTP, SFTP }

    public enum FTPTransferType { ASCII, BINARY }

    public enum FTPConnectMode { ACTIVE, PASV }
}

namespace EnterpriseDT.Util.Debug
{
    /// <summary>Ordered from nothing to everything: a message is logged when its level is at most FTPConnection.LogLevel.</summary>
    public enum LogLevel { OFF, Fatal, Error, Warning, Information, Debug }
}

namespace EnterpriseDT.Net.Ssh
{
    /// <summary>Bit set of preferred ciphers; the program passes 255 ("all"). Stored only: SSH.NET negotiates the cipher.</summary>
    [Flags]
    public enum SSHCipherAlgorithm { }

    /// <summary>Bit set of preferred key exchange methods; stored only, as above.</summary>
    [Flags]
    public enum SSHKeyExchangeMethod { }
}
