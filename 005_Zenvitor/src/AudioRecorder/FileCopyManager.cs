/*
 * Lets the phone act as a client of a PC copy service: it connects, then polls the PC for its next
 * request, sends the metadata of all recordings when asked for the file list, and streams a
 * requested recording in 12 KB chunks. Two flags pace this: _queryCompleted lets only one query be
 * pending, and _downloadChunkSent lets only one chunk be unacknowledged. Start must run first, and
 * the poll timer begins only after the connect completes. Once SetAbortOnConnectionLost has been
 * called, the next completion callback or poll tick tears the session down.
 */
using System;
using System.ServiceModel;
using System.Windows;
using System.Windows.Controls;
using AudioRecorder.AudioRecorderCopier;
using System.Collections.ObjectModel;
using System.IO.IsolatedStorage;
using System.Xml.Serialization;
using System.IO;
using System.ServiceModel.Channels;
using System.Windows.Threading;
using Microsoft.Phone.Shell;

namespace AudioRecorder
{
    public class FileCopyManager
    {
        public const string NOOP = "NOOP";
        /// <summary>
        /// GetNextQuery replies compared below: FILELIST asks for the recording list, and a
        /// download request arrives as DOWNLOADFILE=name.
        /// </summary>
        public const string FILELIST = "FILELIST";
        public const string DOWNLOADFILE = "DOWNLOADFILE";

        /// <summary>
        /// Ticks every two seconds while connected, and each tick queries the PC unless the
        /// previous query is still being handled.
        /// </summary>
        DispatcherTimer _poleClient;
        AudioRecorderCopier.FileCopyServiceClient _clientProxy;

        /// <summary>
        /// True when no query is pending. It is cleared before each GetNextQueryAsync and set again
        /// once that query is fully handled: list sent, upload finished, empty or unknown reply, or
        /// error.
        /// </summary>
        bool _queryCompleted;
        /// <summary>
        /// True when the upload timer may send the next chunk. It is cleared as a chunk goes out
        /// and set again by DownloadFileCompleted.
        /// </summary>
        bool _downloadChunkSent;

        /// <summary>
        /// Open stream of the recording being uploaded, or null when no upload runs; each path that
        /// ends an upload closes it and sets it to null.
        /// </summary>
        IsolatedStorageFileStream _uploadFileStream;

        /// <summary>
        /// Ticks every 10 ms during an upload, and most ticks return at once while the previous
        /// chunk awaits acknowledgement.
        /// </summary>
        DispatcherTimer _fileUploader;

        CopyToPCPage _uiManager;

        bool _abortOnConnectionLost;
        string _abortOnConnectionLostMsg;

        public FileCopyManager(CopyToPCPage uiManager)
        {
            _uiManager = uiManager;

            // Starts true so the first poll tick after connecting sends a query.
            _queryCompleted = true;

            _poleClient = new DispatcherTimer();
            _poleClient.Interval = TimeSpan.FromSeconds(2);
            _poleClient.Tick += new EventHandler(PoleClientLoop);

            _fileUploader = new DispatcherTimer();
            _fileUploader.Interval = TimeSpan.FromMilliseconds(10);
            _fileUploader.Tick += new EventHandler(FileUploader);

        }

        /// <summary>
        /// Builds the proxy from the host name typed on the page, wires the four completion
        /// handlers and starts the async connect; the abort flag is reset so an earlier lost
        /// connection does not end the new session.
        /// </summary>
        public void Start()
        {
            try
            {
                _abortOnConnectionLost = false;
                _queryCompleted = true;

                _clientProxy = new FileCopyServiceClientEx(this, "BasicHttpBinding_IFileCopyService", "http://" + _uiManager.textHostName.Text.Trim() + ":7421/AudioRecorderCopier");
                _clientProxy.ClientConnectCompleted += new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(ClientConnectCompleted);
                _clientProxy.GetNextQueryCompleted += new EventHandler<GetNextQueryCompletedEventArgs>(GetNextQueryCompleted);
                _clientProxy.SendFileListCompleted += new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(SendFileListCompleted);
                _clientProxy.DownloadFileCompleted += new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(DownloadFileCompleted);
                _clientProxy.ClientConnectAsync();
            }
            catch
            {
                _uiManager.ErrorLog("Connection to PC failed");
            }
        }

        public void Stop()
        {
            try
            {
                _fileUploader.Stop();
                if (_uploadFileStream != null)
                {
                    _uploadFileStream.Close();
                    _uploadFileStream = null;
                }
                _poleClient.Stop();
                // Idle detection is disabled on connect so the phone does not idle out during a
                // session, and it is enabled again on every teardown path.
                PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Enabled;
                _uiManager.DisConnected();
                _uiManager.InfoLog("Successfully disconnected from PC");
                _clientProxy.Abort();
                _clientProxy = null;
            }
            catch
            {
                _uiManager.ErrorLog("Error communicating with PC");
            }
        }

        /// <summary>
        /// Only records the message and raises the flag; the teardown itself runs in
        /// NoConnectionAbort on the next callback or poll tick.
        /// </summary>
        public void SetAbortOnConnectionLost(string msg)
        {
            _abortOnConnectionLostMsg = msg;
            _abortOnConnectionLost = true;
        }

        void NoConnectionAbort()
        {
            try
            {
                _fileUploader.Stop();
                if (_uploadFileStream != null)
                {
                    _uploadFileStream.Close();
                    _uploadFileStream = null;
                }

                // The handlers are unhooked before Abort so that completions still arriving from
                // this proxy no longer reach this object.
                _clientProxy.ClientConnectCompleted -= new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(ClientConnectCompleted);
                _clientProxy.GetNextQueryCompleted -= new EventHandler<GetNextQueryCompletedEventArgs>(GetNextQueryCompleted);
                _clientProxy.SendFileListCompleted -= new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(SendFileListCompleted);
                _clientProxy.DownloadFileCompleted -= new EventHandler<System.ComponentModel.AsyncCompletedEventArgs>(DownloadFileCompleted);

                _clientProxy.Abort();
                _clientProxy = null;
                PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Enabled;
                _uiManager.DisConnected();
                _uiManager.ErrorLog(_abortOnConnectionLostMsg);
                _poleClient.Stop();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs when the connect finishes; starting the poll timer here is what begins the query
        /// loop.
        /// </summary>
        void ClientConnectCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            if (CheckForConnectionFailure())
            {
                return;
            }

            PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled;
            _uiManager.Connected();
            _uiManager.InfoLog("Successfully connected to PC");
            _poleClient.Start();
        }

        void GetNextQueryCompleted(object sender, GetNextQueryCompletedEventArgs e)
        {
            if (CheckForConnectionFailure())
            {
                return;
            }

            try
            {
                string result = e.Result;

                // For FILELIST, the metadata of every recording is copied into the list;
                // _queryCompleted stays false until SendFileListCompleted.
                if (result.CompareTo(FILELIST) == 0)
                {
                    ObservableCollection<CommAudioFileInfo> commAudioFileList = new ObservableCollection<CommAudioFileInfo>();

                    foreach (AudioFile audioFile in AudioFileFactory.Instance().AudioFileList.Values)
                    {
                        CommAudioFileInfo commAudioFileInfo = new CommAudioFileInfo();

                        commAudioFileInfo.m_fileName = audioFile.MetaData.FileName;
                        commAudioFileInfo.m_lDuration = audioFile.MetaData.Duration;
                        commAudioFileInfo.m_lFileTime = audioFile.MetaData.FileTime;
                        commAudioFileInfo.m_lSize = audioFile.MetaData.Size;
                        commAudioFileInfo.m_tagName = audioFile.MetaData.TagName;
                        commAudioFileList.Add(commAudioFileInfo);
                    }

                    _clientProxy.SendFileListAsync(commAudioFileList);
                }
                else if (result.IndexOf("=") >= 0)
                {
                    // Splits at the first "=", so "DOWNLOADFILE=rec1.wav" gives "DOWNLOADFILE" and
                    // "rec1.wav"; later "=" signs stay in the name.
                    string[] commands = new String[] { result.Substring(0, result.IndexOf("=")), result.Substring(result.IndexOf("=") + 1) };

                    if (commands[0].CompareTo(DOWNLOADFILE) == 0)
                    {
                        AudioFile _selectedAudioFile = AudioFileFactory.Instance().GetAudioFile(commands[1]);

                        if (_selectedAudioFile == null)
                        {
                            // An unknown file name ends this request, so polling goes on.
                            _queryCompleted = true;
                            return;
                        }

                       _uiManager.InfoLog("Uploading file " + _selectedAudioFile.ViewItem.DisplayName + "...");

                        // Setting _downloadChunkSent lets the first upload tick read at once;
                        // _queryCompleted stays false until FileUploader finishes the file.
                        _uploadFileStream = new IsolatedStorageFileStream(AudioFileFactory.Instance().GetPath(commands[1]), System.IO.FileMode.Open, App._storage);
                        _downloadChunkSent = true;
                        _fileUploader.Start();
                    }
                }
                else
                {
                    // Any other reply, such as NOOP, ends the query so the next tick can poll
                    // again.
                    _queryCompleted = true;
                }
            }
            catch
            {
                _uiManager.ErrorLog("Error communicating with PC");

                // Closes a stream that may have been opened before the failure.
                if (_uploadFileStream != null)
                {
                    _uploadFileStream.Close();
                    _uploadFileStream = null;
                }

                Stop();
            }
        }

        void SendFileListCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            if (CheckForConnectionFailure())
            {
                return;
            }

            // The file list was delivered, so the next poll tick may query again.
            _queryCompleted = true;
        }

        void DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            if (CheckForConnectionFailure())
            {
                return;
            }

            if (e.Error != null)
            {
                _uiManager.ErrorLog("Error uploading file");
                _queryCompleted = true;
                Stop();
                return;
            }

            // The PC acknowledged the last chunk, so the next upload tick can send another.
            _downloadChunkSent = true;
        }

        /// <summary>
        /// Sends at most one chunk per tick, only after the previous one was acknowledged, and
        /// finishes when a read returns no bytes.
        /// </summary>
        void FileUploader(object sender, EventArgs e)
        {
            bool downloadComplete = false;

            try
            {
                if (_uploadFileStream != null)
                {
                    if (!_downloadChunkSent)
                    {
                        return;
                    }

                    // A 30 KB file (30720 bytes) is read as 12288, 12288 and 6144 bytes, and the
                    // fourth read returns 0, which ends the upload.
                    int bufferSize = 12 * 1024;
                    byte[] chunkBuffer = new byte[bufferSize];

                    int readLength = _uploadFileStream.Read(chunkBuffer, 0, bufferSize);

                    if (readLength > 0)
                    {
                        _downloadChunkSent = false;
                        _clientProxy.DownloadFileAsync(chunkBuffer);
                    }
                    else
                    {
                        downloadComplete = true;
                    }
                }
                else
                {
                    _fileUploader.Stop();
                }

                if (downloadComplete)
                {
                    // A null chunk tells the PC the file is complete.
                    _clientProxy.DownloadFileAsync(null);

                    if (_uploadFileStream != null)
                    {
                        _uploadFileStream.Close();
                        _uploadFileStream = null;
                    }

                    // Ending the upload here also ends the DOWNLOADFILE query, so polling resumes.
                    _queryCompleted = true;
                    _fileUploader.Stop();
                    _uiManager.InfoLog("Upload complete.");
                }
            }
            catch
            {
                _uiManager.ErrorLog("Error uploading file");

                if (_uploadFileStream != null)
                {
                    _uploadFileStream.Close();
                    _uploadFileStream = null;
                }

                // The query is marked done before Stop tears down the session.
                _queryCompleted = true;
                _fileUploader.Stop();

                Stop();
            }
        }

        /// <summary>
        /// Called first by every callback and poll tick; true means the session has just been torn
        /// down and the caller must return.
        /// </summary>
        bool CheckForConnectionFailure()
        {
            if (_abortOnConnectionLost)
            {
                NoConnectionAbort();
                return true;
            }

            return false;
        }

        /// <summary>
        /// A tick returns early while a query is still being handled, so slow replies never
        /// overlap.
        /// </summary>
        void PoleClientLoop(object sender, EventArgs e)
        {
            if (CheckForConnectionFailure())
            {
                return;
            }

            if (_queryCompleted == false)
            {
                return;
            }

            try
            {
                // Cleared before the call so later ticks skip until the reply is handled.
                _queryCompleted = false;
                _clientProxy.GetNextQueryAsync();
            }
            catch
            {
                _uiManager.ErrorLog("Error communicating with PC");
                Stop();
            }
        }
    }
}
