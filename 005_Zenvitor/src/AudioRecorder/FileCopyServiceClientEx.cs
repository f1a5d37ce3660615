/*
 * Wraps the generated file-copy service client so that each asynchronous operation goes through a
 * custom channel that catches exceptions and reports them to a FileCopyManager instead of letting
 * them reach the caller. The client's CreateChannel override returns the nested channel, which is
 * given the same manager the client was built with. Each Begin/End pair invokes its named
 * operation through ChannelBase. An EndpointNotFoundException produces a "no service" message, and
 * any other exception produces a generic connection-failed message; both go to
 * SetAbortOnConnectionLost. After a caught failure the Begin methods and EndGetNextQuery return
 * null.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using AudioRecorder.AudioRecorderCopier;


namespace AudioRecorder
{
    public class FileCopyServiceClientEx : FileCopyServiceClient
    {
        /// <summary>
        /// Manager that receives the connection-lost messages; it is passed on to every channel
        /// this client creates.
        /// </summary>
        FileCopyManager _manager;
        public FileCopyServiceClientEx(FileCopyManager manager, string endpointConfigurationName, string remoteAddress)
            : base(endpointConfigurationName, remoteAddress)
        {
            _manager = manager;
        }

        /// <summary>
        /// ClientBase uses the object returned here as the proxy for all operations, so every call
        /// on this client passes through the error handling below.
        /// </summary>
        protected override IFileCopyService CreateChannel()
        {
            return new FileCopyServiceClientChannelEx(_manager, this);
        }



        /// <summary>
        /// ChannelBase supplies BeginInvoke and EndInvoke, which dispatch a call by operation name
        /// over the owning client's inner channel.
        /// </summary>
        private class FileCopyServiceClientChannelEx : ChannelBase<IFileCopyService>, AudioRecorder.AudioRecorderCopier.IFileCopyService
        {
            FileCopyManager _manager;
            public FileCopyServiceClientChannelEx(FileCopyManager manager, System.ServiceModel.ClientBase<AudioRecorder.AudioRecorderCopier.IFileCopyService> client) :
                base(client)
            {
                _manager = manager;
            }

            public System.IAsyncResult BeginGetNextQuery(System.AsyncCallback callback, object asyncState)
            {
                // GetNextQuery takes no parameters, so the argument array is empty.
                object[] _args = new object[0];
                System.IAsyncResult _result = null;
                try
                {
                    // The operation name string must match the contract's operation name, or the
                    // dispatch fails and lands in the general catch below.
                    _result = base.BeginInvoke("GetNextQuery", _args, callback, asyncState);
                }
                catch (EndpointNotFoundException) {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    // Handles every exception other than EndpointNotFoundException, such as a
                    // communication failure or timeout, with the generic message; the exception is
                    // not rethrown.
                    ConnectionFailedError();
                }
                // Stays null when BeginInvoke threw, so callers must expect a null IAsyncResult
                // after a connection failure.
                return _result;
            }

            public string EndGetNextQuery(System.IAsyncResult result)
            {
                // For EndInvoke this array receives out and ref values; the operation has none, so
                // it is empty.
                object[] _args = new object[0];
                string _result = null;
                try
                {
                    // The cast result is the operation's return value; it stays null if EndInvoke
                    // threw.
                    _result = ((string)(base.EndInvoke("GetNextQuery", _args, result)));
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
                return _result;

            }

            public System.IAsyncResult BeginSendFileList(System.Collections.ObjectModel.ObservableCollection<AudioRecorder.AudioRecorderCopier.CommAudioFileInfo> fileList, System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[1];
                // The whole collection is serialized as the operation's single argument.
                _args[0] = fileList;
                System.IAsyncResult _result = null;
                try
                {
                    _result = base.BeginInvoke("SendFileList", _args, callback, asyncState);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
                return _result;
            }

            public void EndSendFileList(System.IAsyncResult result)
            {
                // SendFileList returns nothing and has no out parameters, so nothing is read back.
                object[] _args = new object[0];
                try
                {
                    base.EndInvoke("SendFileList", _args, result);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
            }

            public System.IAsyncResult BeginDownloadFile(byte[] fileContent, System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[1];
                // The full file content travels as one byte array argument in a single message.
                _args[0] = fileContent;
                System.IAsyncResult _result = null;
                try
                {
                    _result = base.BeginInvoke("DownloadFile", _args, callback, asyncState);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
                return _result;

            }

            public void EndDownloadFile(System.IAsyncResult result)
            {
                // Empty because DownloadFile has no out or ref parameters to fill.
                object[] _args = new object[0];
                try
                {
                    base.EndInvoke("DownloadFile", _args, result);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
            }

            public System.IAsyncResult BeginClientConnect(System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[0];
                System.IAsyncResult _result = null;
                try
                {
                    // Same pattern as the other Begin methods: a null result means the failure has
                    // already been reported to the manager.
                    _result = base.BeginInvoke("ClientConnect", _args, callback, asyncState);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
                return _result;
            }

            public void EndClientConnect(System.IAsyncResult result)
            {
                object[] _args = new object[0];
                try
                {
                    // Completes the connect call; a failure here is reported in the same way as a
                    // failure in BeginClientConnect.
                    base.EndInvoke("ClientConnect", _args, result);
                }
                catch (EndpointNotFoundException)
                {
                    // We set the connectionlost variable (AbortOnConnectionLost)
                    NoEndPointError();
                }
                catch
                {
                    ConnectionFailedError();
                }
            }

            /// <summary>
            /// Used only for EndpointNotFoundException, which WCF raises when nothing is listening
            /// at the configured address.
            /// </summary>
            private void NoEndPointError()
            {
                // Hands the message to the manager, which, per the catch comments, sets its
                // connection-lost state.
                _manager.SetAbortOnConnectionLost("Cannot connect, No service detected! Read help for assistance");
            }

            private void ConnectionFailedError()
            {
                // The same manager call as NoEndPointError, with a generic message because the
                // cause is not known here.
                _manager.SetAbortOnConnectionLost("Connection failed!. Read help for assistance");
            }

        }


    }
}
