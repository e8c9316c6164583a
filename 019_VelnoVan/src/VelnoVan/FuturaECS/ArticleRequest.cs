#pragma warning disable 1591

namespace VelnoVan.FuturaECS {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://ws.futura4retail.com/Futura4ECS/2019/01/")]
    public class ArticleRequest : BaseIterationRequest {
        
        private ArticleRequestPriority requestPriorityField;
        
        private string articleIdField;
        
        private string eANField;
        
        private string priceBranchIdField;
        
        private ArticleResponseDetails responseDetailsField;
        
        private System.DateTime changedSinceDateField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public ArticleRequestPriority RequestPriority {
            get {
                return this.requestPriorityField;
            }
            set {
                this.requestPriorityField = value;
                this.RaisePropertyChanged("RequestPriority");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string ArticleId {
            get {
                return this.articleIdField;
            }
            set {
                this.articleIdField = value;
                this.RaisePropertyChanged("ArticleId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string EAN {
            get {
                return this.eANField;
            }
            set {
                this.eANField = value;
                this.RaisePropertyChanged("EAN");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string PriceBranchId {
            get {
                return this.priceBranchIdField;
            }
            set {
                this.priceBranchIdField = value;
                this.RaisePropertyChanged("PriceBranchId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public ArticleResponseDetails ResponseDetails {
            get {
                return this.responseDetailsField;
            }
            set {
                this.responseDetailsField = value;
                this.RaisePropertyChanged("ResponseDetails");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public System.DateTime ChangedSinceDate {
            get {
                return this.changedSinceDateField;
            }
            set {
                this.changedSinceDateField = value;
                this.RaisePropertyChanged("ChangedSinceDate");
            }
        }
    }
}

#pragma warning restore 1591
