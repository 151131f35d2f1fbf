Imports System.Globalization

Module VbExtensions
        Public Sub ToSingle(ByVal value As String, ByRef result As Single)
            Single.TryParse(value, NumberStyles.Float,
                            CultureInfo.InvariantCulture, result)
        End Sub

        ''' <summary>
        ''' Parses the single.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns></returns>
        Public Function Val(ByVal value As String) As Single
            Dim result As Single

            Single.TryParse(value, NumberStyles.Float,
                            CultureInfo.InvariantCulture, result)
            Return result
        End Function

        ''' <summary>
        ''' Formats the specified value.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <param name="style">The style.</param>
        ''' <returns></returns>
        Public Function Format(ByVal value As Single, style As String) As String

            ' style becomes the format specifier, so Format(7, "000") gives "007".
            Return String.Format("{0:" & style & "}", value)
        End Function

    Public Function FormatHex(ByVal value As Int32, style As String) As String

        Return value.ToString(style)
    End Function

    Public Function Chr(ByVal value As Int32) As Char
            ' ChrW takes a UTF-16 code unit, not a code-page value.
            Return ChrW(value)
        End Function

        Public Function Space(ByVal length As Integer) As String
            Return New String(" ", length)
        End Function

        Public Enum DateInterval
            Second = 9
        End Enum

        ''' <summary>
        ''' Only seconds are supported. The result is 0 when value1 is after value2, and otherwise
        ''' it is rounded from TotalSeconds.
        ''' </summary>
        Public Function DateDiff(ByVal intervall As DateInterval, ByVal value1 As DateTime, ByVal value2 As DateTime) As UInteger
            If intervall = DateInterval.Second Then
                If value1 > value2 Then
                Return 0
            Else
                Return (value2 - value1).TotalSeconds
            End If
        Else
                Throw New NotImplementedException("Fehlendes DateIntervall")
            End If
        End Function

    ''' <summary>
    ''' Writes text as UTF-8 into a fixed-width field, keeping only whole characters that fit and
    ''' padding the rest with spaces. Never writes past offset + length.
    ''' </summary>
    Public Sub WriteFixedText(ByVal value As String, ByVal data() As Byte, ByVal offset As Integer, ByVal length As Integer)
        Dim n As Integer = Math.Min(value.Length, length)
        While n > 0 AndAlso System.Text.Encoding.UTF8.GetByteCount(value.Substring(0, n)) > length
            n -= 1
        End While
        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(value.Substring(0, n).PadRight(length))
        Array.Copy(bytes, 0, data, offset, length)
    End Sub
End Module
