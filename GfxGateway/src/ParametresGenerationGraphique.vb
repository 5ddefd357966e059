''' <summary>
''' Holds chart size, axis titles and series; AjouterPoint appends a value and label to the first
''' series whose LibelleSerie matches exactly, does nothing if none matches, and needs Series
''' assigned first, or the loop throws.
''' </summary>
Public Class ParametresGenerationGraphique

    Public LargeurPixel As Integer
    Public HauteurPixel As Integer
    Public TitreAxeY As String
    Public TitreAxeX As String
    Public Series As SerieDonneesMise()

    ''' <summary>
    ''' Ajoute un point à la série identifiée par son libellé
    ''' </summary>
    Public Sub AjouterPoint(ipLibelleSerie As String, ipValeur As Decimal, ipLibelleLabel As String)

        For Each _Serie In Series
            If _Serie.LibelleSerie = ipLibelleSerie Then
                Dim _Point As New PointDonneeMise
                _Point.Valeur = ipValeur
                _Point.LibelleLabel = ipLibelleLabel
                _Serie.Points.Add(_Point)
                Exit For
            End If
        Next

    End Sub

End Class
