<%@ WebService Language="vb" Class="TransferSecureSvc.Transfer" %>
