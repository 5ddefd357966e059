''' <summary>
''' Un point d'une série de données à visualiser sous forme graphique
''' </summary>
Public Class PointDonneeMise

#Region "Proprietes"
    Public Valeur As Decimal
    Public LibelleLabel As String
#End Region

End Class
