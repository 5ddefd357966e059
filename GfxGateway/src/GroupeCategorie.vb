''' <summary>
''' Pairs a label with a reports string, both set through the constructor and kept as given.
''' </summary>
Public Class GroupeCategorie

    Property Libelle1 As String
    Property Reports As String

    ''' <summary>
    ''' Constructeur
    ''' </summary>
    Public Sub New(ipLibelle As String, ipReports As String)
        Libelle1 = ipLibelle
        Reports = ipReports
    End Sub

End Class
