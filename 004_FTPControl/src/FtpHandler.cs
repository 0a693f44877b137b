using System;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace FTPControl
{
    public class FtpHandler
    {
        private string serverName;
        private string userName;
        private string password;

        //Variables
        public string ErrorMessage;
        private string ProtocolPrefix = "ftp://";

        //Constructor
        public FtpHandler(string ServerName, string UserName, string Password)
        {
            serverName = ProtocolPrefix + ServerName;
            userName = UserName;
            password = Password;
        }

        //====================================================
        //================= Methods
        //====================================================
        #region Methods

        //Setters
        public string ServerName
        {
            get { return serverName; }
            set { serverName = ProtocolPrefix + value; }
        }
        public string UserName
        {
            get { return userName; }
            set { userName = value; }
        }
        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        //Authenticate current ServerName, UserName and Password
        public bool Auth()
        {
            return Auth(userName, password);
        }

        //Check is server accessable by provided credintials
        public bool Auth(string UserName, string Password)
        {
            // Any failure, whether network, login or a bad host, is reported only as false, with
            // the exception text kept in ErrorMessage.
            try
            {
                //Set request to do simple ftp listing
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.ListDirectory, serverName);
                request.Credentials = new NetworkCredential(UserName, Password);

                //Set response and response stream
                FtpWebResponse response = (FtpWebResponse)request.GetResponse();
                Stream responseStream = response.GetResponseStream();

                //Close streams
                response.Close();
                responseStream.Close();
                return true;
            }
            catch (Exception ex)
            {
                // ErrorMessage is only overwritten on failure and never cleared on success, so it
                // may hold text from an earlier call.
                ErrorMessage = ex.Message;
                return false;
            }
        }


        //=================================================
        //================= File operations
        //=================================================

        //Uploads file to FTP server
        public bool UploadFile(string LocalFilePath, string FtpSourceFilePath)
        {
            Stream ftpStream = null;
            try
            {
                //Get the object used to communicate with the server.
                FtpWebRequest ftpRequest = GetRequest(WebRequestMethods.Ftp.UploadFile, ServerName + FtpSourceFilePath);

                //Get request stream
                ftpStream = ftpRequest.GetRequestStream();

                //Read the content of the file and write it to the stream
                byte[] buffer = System.IO.File.ReadAllBytes(LocalFilePath);
                // The whole local file is read into memory before writing, so memory use grows
                // with file size, and a missing file fails here before any bytes are sent.
                ftpStream.Write(buffer, 0, buffer.Length);

                //Close streams
                ftpStream.Close();
                // The upload result is not read back, so true means only that the bytes were
                // written and the stream closed without an exception.
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
            finally
            {
                // On an error too, the request stream and its connection are closed.
                if (ftpStream != null)
                    ftpStream.Close();
            }
        }

        //Downloads file
        public bool DownloadFile(string FtpSourceFilePath, string LocalDestinationPath)
        {
            FtpWebResponse response = null;
            FileStream fs = null;
            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.DownloadFile, ServerName + FtpSourceFilePath);

                //Set response and response stream
                response = (FtpWebResponse)request.GetResponse();
                Stream responseStream = response.GetResponseStream();

                //Create buffer and destination file
                byte[] buffer = new byte[2048];
                // FileMode.Create truncates an existing local file, so a failed transfer can leave
                // a partial or empty file behind.
                fs = new FileStream(LocalDestinationPath, FileMode.Create);

                //Loop through the response stream reading data into the 
                //file stream and then into the buffer
                int ReadCount = responseStream.Read(buffer, 0, buffer.Length);
                // Read returns 0 only at end of stream, so chunks of at most 2048 bytes are copied
                // until the download ends.
                while (ReadCount > 0)
                {
                    fs.Write(buffer, 0, ReadCount);
                    ReadCount = responseStream.Read(buffer, 0, buffer.Length);
                }

                //Close streams
                fs.Close();
                responseStream.Close();
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
            finally
            {
                // On an error too, the local file and the response are closed.
                if (fs != null)
                    fs.Close();
                if (response != null)
                    response.Close();
            }
        }

        //Downloads if some file path
        public bool DownloadFiles(string FtpDirectoryPath, string LocalDestinationPath)
        {
            List<string> FileList = GetFilesList(FtpDirectoryPath);
            // An empty listing is reported as failure, and it cannot be told apart from a listing
            // that failed, since GetFilesList swallows errors.
            if (FileList.Count == 0) return false;
            foreach (var file in FileList)
                if (file.Contains('.'))
                {
                    // Names come from the server, so a name such as "..\x.txt" could resolve
                    // outside the target folder, which the next check rejects.
                    string localFilePath = LocalDestinationPath + "\\" + file;
                    if (!IsInsideFolder(LocalDestinationPath, localFilePath))
                    {
                        ErrorMessage = "Invalid file name: " + file;
                        // The first rejected or failed file stops the loop, so files downloaded
                        // earlier stay on disk while the rest are skipped.
                        return false;
                    }
                    if (!DownloadFile(FtpDirectoryPath + '/' + file, localFilePath))
                        return false;
                }
            return true;
        }

        //Check that a local path resolves inside the given folder
        private static bool IsInsideFolder(string Folder, string LocalPath)
        {
            try
            {
                // The trailing separator stops a sibling folder such as "C:\dl2" from matching the
                // root "C:\dl" by prefix alone.
                string root = Path.GetFullPath(Folder + "\\");
                string full = Path.GetFullPath(LocalPath);
                // Windows paths are case-insensitive, so the prefix is compared ignoring case.
                return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                // Paths that GetFullPath cannot resolve, for example ones with invalid characters,
                // count as outside the folder.
                return false;
            }
        }

        //Delete file
        public bool DeleteFile(string FtpSourceFilePath)
        {
            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.DeleteFile, ServerName + FtpSourceFilePath);

                //Set response and response stream
                FtpWebResponse response = (FtpWebResponse)request.GetResponse();

                //Close streams
                response.Close();
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
        }

        //Make new directory 
        public bool MakeDir(string Directory)
        {
            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.MakeDirectory, ServerName + Directory);

                //Set response and response stream
                FtpWebResponse response = (FtpWebResponse)request.GetResponse();

                //Close streams
                response.Close();
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
        }

        //Check if directory exist
        public bool DirectoryExist(string dirFtp, string dir)
        {
            // A failed listing returns an empty list, so this also gives false when the server
            // cannot be reached.
            List<string> DirectoryList = GetDirectoryList(dirFtp);

            for (int i = 0; i < DirectoryList.Count; i++)
            {
                // The match is exact and case-sensitive against names parsed from the LIST output.
                if (DirectoryList[i] == dir) return true;
            }
            return false;
        }

        //Check if file exist
        public bool FileExist(string dirFtp, string file)
        {
            // Only names containing a dot are listed, so a file with no dot is always reported as
            // not existing.
            List<string> FileList = GetFilesList(dirFtp);

            for (int i = 0; i < FileList.Count; i++)
            {
                if (FileList[i] == file) return true;
            }
            return false;
        }

        //Rename file
        public bool RenameFile(string OldPath, string NewPath)
        {
            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.Rename, ServerName + OldPath);
                // RenameTo is passed without the server prefix, so NewPath is taken as the
                // server-side target path.
                request.RenameTo = NewPath;

                //Set response and response stream
                FtpWebResponse response = (FtpWebResponse)request.GetResponse();

                //Close stream
                response.Close();
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
        }

        //Upload content to file
        public bool UploadFileContent(string FtpSourceFilePath, string FileContent)
        {
            Stream ftpStream = null;
            try
            {
                //Get the object used to communicate with the server.
                FtpWebRequest ftpRequest = GetRequest(WebRequestMethods.Ftp.UploadFile, ServerName + FtpSourceFilePath);

                //Get request stream
                ftpStream = ftpRequest.GetRequestStream();

                //Convert the content to UTF-8 bytes, as ReadContentFile reads them, and write them to the stream
                byte[] buffer = Encoding.UTF8.GetBytes(FileContent);
                ftpStream.Write(buffer, 0, buffer.Length);

                //Close streams
                ftpStream.Close();
                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                return false;
            }
            finally
            {
                if (ftpStream != null)
                    ftpStream.Close();
            }
        }

        //Gets list of directory in current path
        public List<string> GetDirectoryList(string CurrentDirectory)
        {
            //Set list
            List<string> DirList = new List<string>();
            FtpWebResponse response = null;

            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.ListDirectoryDetails, ServerName + CurrentDirectory);

                //Set response and response stream
                response = (FtpWebResponse)request.GetResponse();
                Stream responseStream = response.GetResponseStream();

                //Read stream
                StreamReader reader = new StreamReader(responseStream);

                //Reguilar expression pattern
                string pattern = @"^(?<dir>[\-ld])(?<permission>[\-rwx]{9})\s+(?<filecode>\d+)\s+(?<owner>\w+)\s+(?<group>\w+)\s+(?<size>\d+)\s+(?<month>\w{3})\s+(?<day>\d{1,2})\s+(?<timeyear>[\d:]{4,5})\s+(?<filename>(.*))$";
                // The pattern expects Unix-style "ls -l" lines. Lines that do not match, such as
                // DOS-style listings, produce empty groups and are skipped.
                Regex regex = new Regex(pattern);

                //Loop thought directories
                while (!reader.EndOfStream)
                {
                    //Go line by line thought directories results 
                    string line = reader.ReadLine();


                    //Mach the regural expression number 
                    var match = regex.Match(line);

                    string dir = match.Groups["dir"].ToString();
                    string filename = match.Groups["filename"].ToString();

                    //If is directory but not "." or ".." add to list
                    bool isDir = !string.IsNullOrWhiteSpace(dir) && dir.Equals("d", System.StringComparison.OrdinalIgnoreCase);
                    // Only lines whose type character is "d" are kept, so symbolic links marked
                    // "l" are not listed as directories. The "." and ".." entries are excluded as
                    // well.
                    if (
                        isDir && !filename.Equals(".") &&
                       !(filename.Equals("..")
                       )
                      ) DirList.Add(filename);
                }

                //Close stream
                response.Close();
            }
            catch (Exception ex)
            {
                // On failure the entries gathered so far are still returned, and the error is kept
                // only in ErrorMessage.
                ErrorMessage = ex.Message;
            }
            finally
            {
                // On an error too, the response and its reader are closed.
                if (response != null)
                    response.Close();
            }

            return DirList;
        }

        //Return list of files in current directory
        public List<string> GetFilesList(string CurrentDirectory)
        {
            //Set list
            List<string> FileList = new List<string>();
            FtpWebResponse response = null;

            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.ListDirectory, ServerName + CurrentDirectory);

                //Set response and response stream
                response = (FtpWebResponse)request.GetResponse();
                Stream responseStream = response.GetResponseStream();

                //Read stream
                StreamReader reader = new StreamReader(responseStream);

                //Loop thought files
                while (!reader.EndOfStream)
                {
                    //Go line by line thought files 
                    string file = reader.ReadLine();

                    //Add files with dot in names
                    bool contain =
                        file.Contains(".") && file != "." &&
                       (file != ".."
                      );

                    if (contain)
                    {
                        FileList.Add(file);
                    }
                }

                //Close stream
                response.Close();
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
            }
            finally
            {
                if (response != null)
                    response.Close();
            }
            // The result may be partial or empty after an error, and callers cannot tell this from
            // an empty folder except through ErrorMessage.
            return FileList;
        }

        //Read file content
        public string ReadContentFile(string FtpSourceFilePath)
        {
            string content;
            try
            {
                //Set request
                FtpWebRequest request = GetRequest(WebRequestMethods.Ftp.DownloadFile, ServerName + FtpSourceFilePath);

                //Set response and response stream, closed once read
                using (FtpWebResponse response = (FtpWebResponse)request.GetResponse())
                using (Stream responseStream = response.GetResponseStream())
                //Set reader
                using (TextReader reader = new StreamReader(responseStream))
                    //Read file content
                    content = reader.ReadToEnd();
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
                // Null, not an empty string, marks a failed read, because an empty file
                // legitimately gives "".
                content = null;
            }

            return content;
        }


        //Set FtpWebRequest
        private FtpWebRequest GetRequest(string Method, string Path)
        {
            FtpWebRequest request = (FtpWebRequest)WebRequest.Create(Path);
            request.Credentials = new NetworkCredential(userName, password);
            // Setting Proxy to null connects directly, because FtpWebRequest does not support HTTP
            // proxies for most FTP commands.
            request.Proxy = null;
            // Binary mode sends bytes unchanged, with no line-ending conversion, for all transfers
            // including text content.
            request.UseBinary = true;
            request.Method = Method;
            return request;
        }
        #endregion
    }
}
