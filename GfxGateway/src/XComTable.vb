' Wraps an XTable for COM clients. It fetches a record by id, lists all records or those matching
' a field value, and creates or adds records. Each record returned is wrapped in a new
' XComEnregistrement, so repeated calls give separate wrapper objects over the underlying records.
Imports lcpcat
Imports System.Runtime.InteropServices

<ComClass(XComTable.ClassId, XComTable.InterfaceId, XComTable.EventsId)> _
Public Class XComTable

    Public Const ClassId As String = "c8404434-94ab-4c5a-9396-96a337831be9"
    Public Const InterfaceId As String = "fa9e6099-0f64-419c-84e2-4fb35a6c258a"
    Public Const EventsId As String = "9a4b496f-e3ed-432a-aea9-685f841b8879"

    Private mpXTable As XTable

    Public Sub New()
        Tools.AddPrivateBinPath()
    End Sub
    Friend Sub New(ByVal ipXTable As XTable)
        Me.mpXTable = ipXTable
    End Sub
    Public Function RecupererElement(ByVal ipId As Integer) As XComEnregistrement
        Dim vXEnregistrement As XEnregistrement = Me.mpXTable.RecupererElement(ipId)
        ' An unknown id returns Nothing to the caller rather than a wrapper around no record.
        If vXEnregistrement Is Nothing Then
            Return Nothing
        End If
        Return New XComEnregistrement(vXEnregistrement)
    End Function
    ''' <summary>
    ''' Builds a full List and exposes it as IEnumerable, so COM clients can enumerate it.
    ''' </summary>
    Public Function RecupererListeElement() As IEnumerable
        Dim vListe As New List(Of XComEnregistrement)
        Dim vXEnregistrement As XEnregistrement
        For Each vXEnregistrement In Me.mpXTable.RecupererListeElement(Of XEnregistrement)()
            vListe.Add(New XComEnregistrement(vXEnregistrement))
        Next
        Return vListe
    End Function
    Public Function RecupererListeElementFiltre(ByVal ipNomChamp As String, ByVal ipValeur As String) As IEnumerable
        Dim vListe As New List(Of XComEnregistrement)
        Dim vXEnregistrement As XEnregistrement
        For Each vXEnregistrement In Me.mpXTable.RecupererListeElement(Of XEnregistrement)()
            ' Compares the field's text value with the given string for equality, so a filter of
            ' "5" matches only fields whose value reads exactly "5".
            If vXEnregistrement.RecupererValeur(ipNomChamp) = ipValeur Then
                vListe.Add(New XComEnregistrement(vXEnregistrement))
            End If
        Next
        Return vListe
    End Function
    Public Function CreerElement() As XComEnregistrement
        Try
            ' Logs before the attempt. On a Nothing result, the start message is logged again,
            ' followed by "erreur". Exceptions are logged and turned into Nothing.
            Loggeur.Notifier("Création d'un nouvel enregistrement de la table {0}", Me.mpXTable.Code)
            Dim vEnregistrement As XEnregistrement = Me.mpXTable.CreerNouvelEnregistrement(True, Nothing, Nothing, Nothing, Nothing)
            If Not vEnregistrement Is Nothing Then
                Loggeur.Notifier("Resultat: Créé")
                Return New XComEnregistrement(vEnregistrement)
            Else
                Loggeur.Notifier("Création d'un nouvel enregistrement de la table {0}", Me.mpXTable.Code)
                Loggeur.Notifier("Resultat: erreur")
                Return Nothing
            End If
        Catch ex As Exception
            Loggeur.NotifierErr(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' ByRef: the caller's wrapper is repointed to the record returned by
    ''' AjouterEtRecupererEnregistrement. A second, separate wrapper over that same record is also
    ''' returned as Object.
    ''' </summary>
    Public Function AjouterElement(ByRef iopXComEnregistrement As XComEnregistrement) As Object
        Dim vXEnregistrement As XEnregistrement = iopXComEnregistrement.GetRecord()
        vXEnregistrement = Me.mpXTable.AjouterEtRecupererEnregistrement(Of XEnregistrement)(vXEnregistrement)
        iopXComEnregistrement.SetRecord(vXEnregistrement)
        Return New XComEnregistrement(vXEnregistrement)
    End Function
End Class
