Partial Public Class Tools

#Region "Constantes des appels de services"
    ' Déclaration XML des documents envoyés aux services web : version, encodage, standalone
    Private Const _XmlVersion As String = "1.0"
    Private Const _XmlEncodage As String = "utf-8"
    Private Const _XmlStandalone As String = "no"

    ' En-têtes des appels SOAP
    Private Const _RequestTypeKey As String = "Accept"
    Private Const _RequestTypeValue As String = "text/xml"
    Private Const _ContentTypeKey As String = "Content-Type"
    Private Const _ContentTypeValue As String = "text/xml; charset=utf-8"
    Private Const _SoapActionKey As String = "SOAPAction"

    ' Parties de l'url du reporting (voir BeldaTia.Url.EnvoyerReportingWCFRest)
    Private Const CstQueryKeyPrefix As String = "cle="
    Private Const CstQueryKeySeparator As String = "&"
    Private Const CstGraphique_Inclure As String = "true"
    Private Const CstGraphique_Ignorer As String = "false"
#End Region

End Class
