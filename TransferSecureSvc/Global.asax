<%@ Application Inherits="TransferSecureSvc.Global" %>
