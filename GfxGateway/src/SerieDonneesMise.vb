''' <summary>
''' Contient les informations  d'une série de données à visualiser sous forme graphique
''' </summary>
Public Class SerieDonneesMise

#Region "Proprietes"
    Public LibelleSerie As String
    ''' <summary>
    ''' Created empty with each instance, so points can be added straight after construction.
    ''' </summary>
    Public Points As New List(Of PointDonneeMise)
#End Region

    ''' <summary>
    ''' Contructeur
    ''' </summary>
    Public Sub New(ipLibelleSerie As String)
        Me.LibelleSerie = ipLibelleSerie
    End Sub

End Class
