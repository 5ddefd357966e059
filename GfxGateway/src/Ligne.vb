''' <summary>
''' Holds one named data point (an optional X value, a numeric value, a text label and a further
''' Double) behind plain properties.
''' </summary>
Public Class Ligne

    Private mNom As String
    Public Property Nom() As String
        Get
            Return mNom
        End Get
        Set(ByVal value As String)
            mNom = value
        End Set
    End Property


    ''' <summary>
    ''' Nullable so the X value can be absent, and it starts as Nothing.
    ''' </summary>
    Private mValeurX As System.Nullable(Of Double)
    Public Property ValeurX() As System.Nullable(Of Double)
        Get
            Return mValeurX
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            mValeurX = value
        End Set
    End Property

    Private mValeur As Double
    Public Property Valeur() As Double
        Get
            Return mValeur
        End Get
        Set(ByVal value As Double)
            mValeur = value
        End Set
    End Property


    Private mValeurEtiquette As String
    ''' <summary>
    ''' Typed Object but stored as a String: the setter runs CStr, so reads return text, and values
    ''' CStr cannot convert throw.
    ''' </summary>
    Public Property ValeurEtiquette() As Object
        Get
            Return mValeurEtiquette
        End Get
        Set(ByVal value As Object)
            mValeurEtiquette = CStr(value)
        End Set
    End Property

    Private mEstExplose As Double
    Public Property EstExplose() As Double
        Get
            Return mEstExplose
        End Get
        Set(ByVal Value As Double)
            mEstExplose = Value
        End Set
    End Property

    ''' <summary>
    ''' Text fields start empty rather than Nothing, and the Doubles stay zero.
    ''' </summary>
    Public Sub New()
        Me.mNom = String.Empty
        Me.mValeurX = Nothing
        Me.mValeurEtiquette = String.Empty
    End Sub

End Class
