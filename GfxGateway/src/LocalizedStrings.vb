''' <summary>
''' Stand-in for the project's table of hidden strings: it decodes nothing and holds no text;
''' each key gives back its own digits.
''' </summary>
Friend NotInheritable Class LocalizedStrings
    Public Shared Function dj(ByVal ipCle As Integer) As String
        Return ipCle.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
