/*
 * Client-side SOAP proxy for an activation web service. WSAttivazione exposes three operations,
 * CodeGen, CercaProdotto and SbloccaAttivazione, each as a blocking method plus a Begin/End pair.
 * sCliente is the record that CercaProdotto's reply is deserialized into. Every method forwards to
 * the inherited Invoke, BeginInvoke or EndInvoke of SoapHttpClientProtocol, passing the operation
 * name and arguments in declared order, and casts the first element of the result array to its
 * return type. Form1 uses only the blocking CercaProdotto and SbloccaAttivazione.
 */
namespace GestioneAttivazioni.wsattivazione {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="WSAttivazioneSoap", Namespace="http://Articoli.ralneRen.com/Attivazione/")]
    public class WSAttivazione : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public WSAttivazione() {
            // The default endpoint is on the local machine; Form1 keeps this default, so reaching
            // another server means setting Url on the instance after construction.
            this.Url = "http://localhost/wsattivazione/attivazione.asmx";
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://Articoli.ralneRen.com/Attivazione/CodeGen", RequestNamespace="http://Articoli.ralneRen.com/Attivazione/", ResponseNamespace="http://Articoli.ralneRen.com/Attivazione/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string CodeGen(string CodiceProdotto, string seriale) {
            // Invoke sends the array's values, in this order, as the wrapped request elements and
            // blocks until the reply is parsed; a SOAP fault from the server surfaces as
            // SoapException.
            object[] results = this.Invoke("CodeGen", new object[] {
                        CodiceProdotto,
                        seriale});
            // The reply's single return value sits at index 0 of the result array.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginCodeGen(string CodiceProdotto, string seriale, System.AsyncCallback callback, object asyncState) {
            // Starts the same call without blocking; the returned IAsyncResult must be handed to
            // EndCodeGen to get the string or the call's exception.
            return this.BeginInvoke("CodeGen", new object[] {
                        CodiceProdotto,
                        seriale}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndCodeGen(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://Articoli.ralneRen.com/Attivazione/CercaProdotto", RequestNamespace="http://Articoli.ralneRen.com/Attivazione/", ResponseNamespace="http://Articoli.ralneRen.com/Attivazione/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public sCliente CercaProdotto(string CodiceProdotto) {
            object[] results = this.Invoke("CercaProdotto", new object[] {
                        CodiceProdotto});
            // The cast yields the deserialized sCliente; Form1 reads its Cliente field to tell a
            // found product from a missing one.
            return ((sCliente)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginCercaProdotto(string CodiceProdotto, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CercaProdotto", new object[] {
                        CodiceProdotto}, callback, asyncState);
        }
        
        /// <remarks/>
        public sCliente EndCercaProdotto(System.IAsyncResult asyncResult) {
            // EndInvoke waits if the call has not finished yet and rethrows any failure raised
            // during it.
            object[] results = this.EndInvoke(asyncResult);
            return ((sCliente)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://Articoli.ralneRen.com/Attivazione/SbloccaAttivazione", RequestNamespace="http://Articoli.ralneRen.com/Attivazione/", ResponseNamespace="http://Articoli.ralneRen.com/Attivazione/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SbloccaAttivazione(int ID_Attivazione) {
            object[] results = this.Invoke("SbloccaAttivazione", new object[] {
                        ID_Attivazione});
            // The service's integer status is returned unchanged; Form1 treats 1 as success and
            // every other value as failure.
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSbloccaAttivazione(int ID_Attivazione, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SbloccaAttivazione", new object[] {
                        ID_Attivazione}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndSbloccaAttivazione(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://Articoli.ralneRen.com/Attivazione/")]
    public class sCliente {
        
        /// <remarks/>
        public int ID_Attivazione;
        
        /// <remarks/>
        public string Cliente;
        
        /// <remarks/>
        public System.DateTime DataAttivazione;
        
        /// <remarks/>
        public string CodiceAttivazione;
    }
}
