namespace QuataRo.Tariscope.DataSource.WebServicesOXO.Source {
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System;
    
    
    /// <remarks/>
    [GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class DeleteCurrentTicketCompletedEventArgs : AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal DeleteCurrentTicketCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public DeleteCurrentTicketRes Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((DeleteCurrentTicketRes)(this.results[0]));
            }
        }
    }
}
