#pragma warning disable 1591

namespace AudioRecorder.AudioRecorderCopier {
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="AudioRecorderCopier.IFileCopyService")]
    public interface IFileCopyService {
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IFileCopyService/GetNextQuery", ReplyAction="http://tempuri.org/IFileCopyService/GetNextQueryResponse")]
        System.IAsyncResult BeginGetNextQuery(System.AsyncCallback callback, object asyncState);
        
        string EndGetNextQuery(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IFileCopyService/SendFileList", ReplyAction="http://tempuri.org/IFileCopyService/SendFileListResponse")]
        System.IAsyncResult BeginSendFileList(System.Collections.ObjectModel.ObservableCollection<CommAudioFileInfo> fileList, System.AsyncCallback callback, object asyncState);
        
        void EndSendFileList(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IFileCopyService/DownloadFile", ReplyAction="http://tempuri.org/IFileCopyService/DownloadFileResponse")]
        System.IAsyncResult BeginDownloadFile(byte[] fileContent, System.AsyncCallback callback, object asyncState);
        
        void EndDownloadFile(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IFileCopyService/ClientConnect", ReplyAction="http://tempuri.org/IFileCopyService/ClientConnectResponse")]
        System.IAsyncResult BeginClientConnect(System.AsyncCallback callback, object asyncState);
        
        void EndClientConnect(System.IAsyncResult result);
    }
}
