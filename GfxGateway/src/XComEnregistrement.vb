' Wraps one XEnregistrement record for COM clients. Typed getters and setters forward to the
' record by field name, and booleans are stored as the text "O" or "N". Instances normally come
' from XComTable, which builds them around an existing record and may repoint them through
' SetRecord after an insert.
Imports lcpcat
Imports System.Runtime.InteropServices


<ComClass(XComEnregistrement.ClassId, XComEnregistrement.InterfaceId, XComEnregistrement.EventsId)> _
Public Class XComEnregistrement
    Public Const ClassId As String = "d7d09ec5-7c00-4fdc-88fe-04d5ee6973c4"
    Public Const InterfaceId As String = "f74186d4-5bff-40d5-ba71-f32e77fb8bd6"
    Public Const EventsId As String = "99c87211-b45b-4c89-947a-811e9b09acc1"

    Private mpEnregistrement As XEnregistrement

    ''' <summary>
    ''' An instance built by COM through this constructor holds no record, so its members fail until
    ''' SetRecord assigns one.
    ''' </summary>
    Public Sub New()
        Tools.AddPrivateBinPath()
    End Sub
    Friend Sub New(ByVal ipEnregistrement As XEnregistrement)
        Me.mpEnregistrement = ipEnregistrement
    End Sub
    ''' <summary>
    ''' Used by XComTable.AjouterElement to read the record and then replace it with the one the
    ''' table returns.
    ''' </summary>
    Friend Function GetRecord() As XEnregistrement
        Return Me.mpEnregistrement
    End Function
    Friend Sub SetRecord(ByVal ipEnregistrement As XEnregistrement)
        Me.mpEnregistrement = ipEnregistrement
    End Sub
    Public Function RecupererTable(ByVal ipNomTable As String) As XComTable
        Dim vXTable As XTable = Me.mpEnregistrement.XBib.RecupererTable(ipNomTable)
        Return New XComTable(vXTable)
    End Function
    Public ReadOnly Property Id() As Integer
        Get
            Return Me.mpEnregistrement.Id
        End Get
    End Property
    Public Function RecupererValeurString(ByVal ipNomChamp As String) As String
        Return Me.mpEnregistrement.RecupererValeur(ipNomChamp)
    End Function
    Public Sub DefinirValeurString(ByVal ipNomChamp As String, ByVal ipValeur As String)
        Me.mpEnregistrement.DefinirValeur(ipNomChamp, ipValeur)
    End Sub
    Public Function RecupererValeurInteger(ByVal ipNomChamp As String) As Integer
        Return Me.mpEnregistrement.RecupererValeur(ipNomChamp, 0)
    End Function
    Public Sub DefinirValeurInteger(ByVal ipNomChamp As String, ByVal ipValeur As Integer)
        Me.mpEnregistrement.DefinirValeur(ipNomChamp, ipValeur)
    End Sub
    ''' <summary>
    ''' The Long variants take and return Integer and make the same calls as the Integer ones.
    ''' </summary>
    Public Function RecupererValeurLong(ByVal ipNomChamp As String) As Integer
        Return Me.mpEnregistrement.RecupererValeur(ipNomChamp, 0)
    End Function
    Public Sub DefinirValeurLong(ByVal ipNomChamp As String, ByVal ipValeur As Integer)
        Me.mpEnregistrement.DefinirValeur(ipNomChamp, ipValeur)
    End Sub
    Public Function RecupererValeurDouble(ByVal ipNomChamp As String) As Double
        Return Me.mpEnregistrement.RecupererValeur(ipNomChamp, 0.0)
    End Function
    Public Sub DefinirValeurDouble(ByVal ipNomChamp As String, ByVal ipValeur As Double)
        Me.mpEnregistrement.DefinirValeur(ipNomChamp, ipValeur)
    End Sub
    Public Function RecupererValeurBoolean(ByVal ipNomChamp As String) As Boolean
        ' Only an exact "N" reads as False, so an empty value or "O" reads as True.
        Return Me.mpEnregistrement.RecupererValeur(ipNomChamp, String.Empty) <> "N"
    End Function
    Public Sub DefinirValeurBoolean(ByVal ipNomChamp As String, ByVal ipValeur As Boolean)
        ' Writes "O" for True and "N" for False, the pair the getter above reads back.
        Me.mpEnregistrement.DefinirValeur(ipNomChamp, CStr(IIf(ipValeur, "O", "N")))
    End Sub
    Public Sub Supprimer()
        Me.mpEnregistrement.Supprimer()
    End Sub
    Public Function Dupliquer(ByVal ipNomChampParent As String, ByVal ipIdChampParent As Long, ByVal ipBaseDest As XComBib) As Integer
        ' The Long parent id is narrowed with CInt, so a value outside the Integer range raises an
        ' OverflowException. The copy targets the XBib behind the destination XComBib, and the
        ' remaining arguments are passed as Nothing or False.
        Return Me.mpEnregistrement.Dupliquer(ipNomChampParent, CInt(ipIdChampParent), ipBaseDest.GetLibrary(), Nothing, False, Nothing, Nothing)
    End Function
End Class
