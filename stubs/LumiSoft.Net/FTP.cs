// Small replacement of the LumiSoft.Net library (not served by NuGet): FTP listing items, reply
// lines and the event arguments that an FTP_Session raises for the host to handle each command.
using System;
using System.Collections.Generic;
using System.IO;

namespace LumiSoft.Net.FTP
{
    /// <summary>One entry of a directory listing.</summary>
    public class FTP_ListItem
    {
        public FTP_ListItem(string name, long size, DateTime modified, bool isDir)
        {
            Name = name;
            Size = size;
            Modified = modified;
            IsDir = isDir;
        }

        public string Name { get; }
        public long Size { get; }
        public DateTime Modified { get; }
        public bool IsDir { get; }
    }

    /// <summary>One line of an FTP reply: "250 text" when last, "250-text" otherwise.</summary>
    public class FTP_t_ReplyLine
    {
        public FTP_t_ReplyLine(int replyCode, string text, bool isLastLine)
        {
            ReplyCode = replyCode;
            Text = text;
            IsLastLine = isLastLine;
        }

        public int ReplyCode { get; }
        public string Text { get; }
        public bool IsLastLine { get; }

        public override string ToString()
        {
            return ReplyCode + (IsLastLine ? " " : "-") + Text + "\r\n";
        }
    }
}

namespace LumiSoft.Net.FTP.Server
{
    using LumiSoft.Net.FTP;

    public class FTP_e_Authenticate : EventArgs
    {
        public FTP_e_Authenticate(string user, string password)
        {
            User = user;
            Password = password;
        }

        public string User { get; }
        public string Password { get; }
        public bool IsAuthenticated { get; set; }
    }

    public class FTP_e_GetDirListing : EventArgs
    {
        public FTP_e_GetDirListing(string path)
        {
            Path = path;
        }

        public string Path { get; }
        public List<FTP_ListItem> Items { get; } = new List<FTP_ListItem>();
        public FTP_t_ReplyLine[] Response { get; set; }
    }

    /// <summary>Base of the commands that only answer with reply lines.</summary>
    public abstract class FTP_e_Reply : EventArgs
    {
        public FTP_t_ReplyLine[] Response { get; set; }
    }

    /// <summary>Base of the commands that hand a stream to the session.</summary>
    public abstract class FTP_e_File : FTP_e_Reply
    {
        protected FTP_e_File(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
        public Stream FileStream { get; set; }
    }

    public class FTP_e_GetFile : FTP_e_File
    {
        public FTP_e_GetFile(string fileName) : base(fileName) { }
    }

    public class FTP_e_Stor : FTP_e_File
    {
        public FTP_e_Stor(string fileName) : base(fileName) { }
    }

    public class FTP_e_Appe : FTP_e_File
    {
        public FTP_e_Appe(string fileName) : base(fileName) { }
    }

    public class FTP_e_GetFileSize : FTP_e_Reply
    {
        public FTP_e_GetFileSize(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
        public long FileSize { get; set; } = -1;
    }

    public class FTP_e_Dele : FTP_e_Reply
    {
        public FTP_e_Dele(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
    }

    public class FTP_e_Cdup : FTP_e_Reply
    {
    }

    public class FTP_e_Cwd : FTP_e_Reply
    {
        public FTP_e_Cwd(string dirName)
        {
            DirName = dirName;
        }

        public string DirName { get; }
    }

    public class FTP_e_Mkd : FTP_e_Cwd
    {
        public FTP_e_Mkd(string dirName) : base(dirName) { }
    }

    public class FTP_e_Rmd : FTP_e_Cwd
    {
        public FTP_e_Rmd(string dirName) : base(dirName) { }
    }

    public class FTP_e_Rnto : FTP_e_Reply
    {
        public FTP_e_Rnto(string sourcePath, string targetPath)
        {
            SourcePath = sourcePath;
            TargetPath = targetPath;
        }

        public string SourcePath { get; }
        public string TargetPath { get; }
    }
}
