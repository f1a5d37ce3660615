namespace AudioRecorder.AudioRecorderCopier {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CommAudioFileInfo", Namespace="http://schemas.datacontract.org/2004/07/AudioRecorderCopier")]
    public class CommAudioFileInfo : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string m_fileNameField;
        
        private long m_lDurationField;
        
        private long m_lFileTimeField;
        
        private long m_lSizeField;
        
        private string m_tagNameField;
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string m_fileName {
            get {
                return this.m_fileNameField;
            }
            set {
                if ((object.ReferenceEquals(this.m_fileNameField, value) != true)) {
                    this.m_fileNameField = value;
                    this.RaisePropertyChanged("m_fileName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long m_lDuration {
            get {
                return this.m_lDurationField;
            }
            set {
                if ((this.m_lDurationField.Equals(value) != true)) {
                    this.m_lDurationField = value;
                    this.RaisePropertyChanged("m_lDuration");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long m_lFileTime {
            get {
                return this.m_lFileTimeField;
            }
            set {
                if ((this.m_lFileTimeField.Equals(value) != true)) {
                    this.m_lFileTimeField = value;
                    this.RaisePropertyChanged("m_lFileTime");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public long m_lSize {
            get {
                return this.m_lSizeField;
            }
            set {
                if ((this.m_lSizeField.Equals(value) != true)) {
                    this.m_lSizeField = value;
                    this.RaisePropertyChanged("m_lSize");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string m_tagName {
            get {
                return this.m_tagNameField;
            }
            set {
                if ((object.ReferenceEquals(this.m_tagNameField, value) != true)) {
                    this.m_tagNameField = value;
                    this.RaisePropertyChanged("m_tagName");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class GetNextQueryCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetNextQueryCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
}
