''' <summary>
''' Holds one series of the chart grid, made of a name and a list of Ligne rows. ListeLigne returns
''' the live list, so callers add, clear and edit rows in place. The Integer constructor pre-fills
''' that many empty rows.
''' </summary>
Public Class Colonne

#Region "Variable"
    Public Const CstLargeurAuto As Integer = -1
    Protected _ListeLigne As New List(Of Ligne)
    Private mpNomColonne As String = String.Empty
#End Region


#Region "Constructeur"
    Public Sub New(ByVal ipNombreLigne As Integer)
        For i = 1 To ipNombreLigne
            _ListeLigne.Add(New Ligne)
        Next
    End Sub

    Public Sub New()
    End Sub

#End Region

    Public ReadOnly Property ListeLigne() As List(Of Ligne)
        Get
            Return _ListeLigne
        End Get
    End Property
    Public Property Nom() As String
        Get
            Return mpNomColonne
        End Get
        Set(ByVal Value As String)
            mpNomColonne = Value
        End Set
    End Property
End Class
