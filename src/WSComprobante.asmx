<%@ WebService Language="VB" CodeBehind="WSComprobante.vb" Class="eReceptor_WS.WSComprobante" %>
