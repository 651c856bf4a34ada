Imports System.Drawing
Imports System.Globalization

Namespace Global.SoltaVia.Compilation.Serialization

    ''' <summary>
    ''' Text form of values that XmlSerializer cannot write itself. FromColor and ToColor form a
    ''' pair: a named colour is written by its name, any other as #AARRGGBB, so alpha is kept
    ''' and a colour is never written as an empty string.
    ''' </summary>
    Public Class XmlCustomFormatter

        Public Shared Function FromColor(ByVal color As Color) As String
            If color.IsNamedColor Then
                Return color.Name
            End If

            Return "#" & color.ToArgb().ToString("X8", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Reads what FromColor writes. Empty text gives Color.Empty.
        ''' </summary>
        Public Shared Function ToColor(ByVal value As String) As Color
            If String.IsNullOrEmpty(value) Then
                Return Color.Empty
            End If

            If value.StartsWith("#") Then
                Return Color.FromArgb(Integer.Parse(value.Substring(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture))
            End If

            Return Color.FromName(value)
        End Function

    End Class

End Namespace
