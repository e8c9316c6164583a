namespace NorveTor.DPDCloudService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3221.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://dpd.com/common/service/types/ParcelLifeCycleService/2.0")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ShipmentInfo : StatusInfo {
        
        private ContentItem receiverField;
        
        private ContentItem predictInformationField;
        
        private ContentItem serviceDescriptionField;
        
        private ContentItem additionalServiceElementsField;
        
        private TrackingProperty[] trackingPropertyField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ContentItem receiver {
            get {
                return this.receiverField;
            }
            set {
                this.receiverField = value;
                this.RaisePropertyChanged("receiver");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ContentItem predictInformation {
            get {
                return this.predictInformationField;
            }
            set {
                this.predictInformationField = value;
                this.RaisePropertyChanged("predictInformation");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ContentItem serviceDescription {
            get {
                return this.serviceDescriptionField;
            }
            set {
                this.serviceDescriptionField = value;
                this.RaisePropertyChanged("serviceDescription");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ContentItem additionalServiceElements {
            get {
                return this.additionalServiceElementsField;
            }
            set {
                this.additionalServiceElementsField = value;
                this.RaisePropertyChanged("additionalServiceElements");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("trackingProperty", Order=4, Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TrackingProperty[] trackingProperty {
            get {
                return this.trackingPropertyField;
            }
            set {
                this.trackingPropertyField = value;
                this.RaisePropertyChanged("trackingProperty");
            }
        }
    }
}
