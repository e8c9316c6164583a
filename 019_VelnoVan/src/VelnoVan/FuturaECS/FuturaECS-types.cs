namespace VelnoVan.FuturaECS {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class IterationStatus : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string iterationIdField;
        
        private int maxCountField;
        
        private int countField;
        
        private int requestedBlockIndexField;
        
        private int requestedBlockSizeField;
        
        private string iterationInfoField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string IterationId {
            get {
                return this.iterationIdField;
            }
            set {
                this.iterationIdField = value;
                this.RaisePropertyChanged("IterationId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public int MaxCount {
            get {
                return this.maxCountField;
            }
            set {
                this.maxCountField = value;
                this.RaisePropertyChanged("MaxCount");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int Count {
            get {
                return this.countField;
            }
            set {
                this.countField = value;
                this.RaisePropertyChanged("Count");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public int RequestedBlockIndex {
            get {
                return this.requestedBlockIndexField;
            }
            set {
                this.requestedBlockIndexField = value;
                this.RaisePropertyChanged("RequestedBlockIndex");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public int RequestedBlockSize {
            get {
                return this.requestedBlockSizeField;
            }
            set {
                this.requestedBlockSizeField = value;
                this.RaisePropertyChanged("RequestedBlockSize");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string IterationInfo {
            get {
                return this.iterationInfoField;
            }
            set {
                this.iterationInfoField = value;
                this.RaisePropertyChanged("IterationInfo");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class AddressType : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string typeNameField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string TypeName {
            get {
                return this.typeNameField;
            }
            set {
                this.typeNameField = value;
                this.RaisePropertyChanged("TypeName");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class TaskMessage : object, System.ComponentModel.INotifyPropertyChanged {
        
        private MessageLevel taskMessageLevelField;
        
        private MessageErrorCode errorCodeField;
        
        private string eventKeyField;
        
        private System.DateTime eventTimestampField;
        
        private string relatedComponentField;
        
        private string relatedBehaviourField;
        
        private string descriptionField;
        
        private string[] exceptionMessagesField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public MessageLevel TaskMessageLevel {
            get {
                return this.taskMessageLevelField;
            }
            set {
                this.taskMessageLevelField = value;
                this.RaisePropertyChanged("TaskMessageLevel");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public MessageErrorCode ErrorCode {
            get {
                return this.errorCodeField;
            }
            set {
                this.errorCodeField = value;
                this.RaisePropertyChanged("ErrorCode");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string EventKey {
            get {
                return this.eventKeyField;
            }
            set {
                this.eventKeyField = value;
                this.RaisePropertyChanged("EventKey");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public System.DateTime EventTimestamp {
            get {
                return this.eventTimestampField;
            }
            set {
                this.eventTimestampField = value;
                this.RaisePropertyChanged("EventTimestamp");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string RelatedComponent {
            get {
                return this.relatedComponentField;
            }
            set {
                this.relatedComponentField = value;
                this.RaisePropertyChanged("RelatedComponent");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string RelatedBehaviour {
            get {
                return this.relatedBehaviourField;
            }
            set {
                this.relatedBehaviourField = value;
                this.RaisePropertyChanged("RelatedBehaviour");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
                this.RaisePropertyChanged("Description");
            }
        }
        
        [System.Xml.Serialization.XmlArrayAttribute(Order=7)]
        public string[] ExceptionMessages {
            get {
                return this.exceptionMessagesField;
            }
            set {
                this.exceptionMessagesField = value;
                this.RaisePropertyChanged("ExceptionMessages");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class TaskStatus : object, System.ComponentModel.INotifyPropertyChanged {
        
        private ProcessingStatus processingStatusField;
        
        private long taskDurationField;
        
        private string taskInfoField;
        
        private TaskMessage[] taskMessagesField;
        
        private WorkerRecommendation workerRecommendationField;
        
        private int workerRecommendationDelaySecondsField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public ProcessingStatus ProcessingStatus {
            get {
                return this.processingStatusField;
            }
            set {
                this.processingStatusField = value;
                this.RaisePropertyChanged("ProcessingStatus");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public long TaskDuration {
            get {
                return this.taskDurationField;
            }
            set {
                this.taskDurationField = value;
                this.RaisePropertyChanged("TaskDuration");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string TaskInfo {
            get {
                return this.taskInfoField;
            }
            set {
                this.taskInfoField = value;
                this.RaisePropertyChanged("TaskInfo");
            }
        }
        
        [System.Xml.Serialization.XmlArrayAttribute(Order=3)]
        public TaskMessage[] TaskMessages {
            get {
                return this.taskMessagesField;
            }
            set {
                this.taskMessagesField = value;
                this.RaisePropertyChanged("TaskMessages");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public WorkerRecommendation WorkerRecommendation {
            get {
                return this.workerRecommendationField;
            }
            set {
                this.workerRecommendationField = value;
                this.RaisePropertyChanged("WorkerRecommendation");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public int WorkerRecommendationDelaySeconds {
            get {
                return this.workerRecommendationDelaySecondsField;
            }
            set {
                this.workerRecommendationDelaySecondsField = value;
                this.RaisePropertyChanged("WorkerRecommendationDelaySeconds");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ReturnReasonResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(BaseCreatorResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(IbtCreatorResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(UpdateIbtResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(StatusResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendVoucherResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendOrderResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendInvoiceResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendDeliveryNoteResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendCustomerResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CheckDeletedObjectResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(VatResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SystemColourResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendStockCorrectionResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FindStockResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SizeRangeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SizeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ShopResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SalutationResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PaymentTypeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(LanguageResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ManufacturerColourResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(DiscountReasonResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FindCustomerResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CurrencyResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CountryResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CharacteristicTypeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(BrandResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FindArticleResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(BaseIterationResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SalesReceiptResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(DeletedObjectsIterationResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(VoucherResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(StockResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ProductGroupResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(OrderStockResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(OrderResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ManufacturerResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SendGoodsInAdviceConfirmationResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(GetGoodsInAdviceResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(InvoiceResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(DeliveryNoteResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(EmployeeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CustomerPurchaseHistoryResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CustomerResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CharacteristicResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(BranchResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ArticleResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(AddressTypeResponse))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(AdditionalCostDefinitionResponse))]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class BaseResponse : object, System.ComponentModel.INotifyPropertyChanged {
        
        private TaskStatus taskStatusField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public TaskStatus TaskStatus {
            get {
                return this.taskStatusField;
            }
            set {
                this.taskStatusField = value;
                this.RaisePropertyChanged("TaskStatus");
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
}
