' Stand-in for Microsoft.International.Converters.PinYinConverter (no package is served). It
' reads the Mandarin readings (kMandarin) of Debian's unicode-data Unihan file and gives them in
' the library's form: upper case with the tone digit, e.g. ZHONG1. A character with no reading
' throws, as the library does for a character that is not Chinese.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Text

Namespace Microsoft.International.Converters.PinYinConverter
    Public Class ChineseChar
        Private Shared s_hReadings As Dictionary(Of Integer, String())
        Private Const UnihanFile As String = "/usr/share/unicode/Unihan_Readings.txt.bz2"

        Private ReadOnly m_oPinyins As ReadOnlyCollection(Of String)

        Public Sub New(ByVal ch As Char)
            Dim readings As String() = Nothing
            If Not GetReadings().TryGetValue(AscW(ch), readings) Then
                Throw New NotSupportedException("Not a Chinese character: " & ch)
            End If
            m_oPinyins = New ReadOnlyCollection(Of String)(readings.Select(AddressOf ToNumbered).ToList)
        End Sub

        Public ReadOnly Property Pinyins As ReadOnlyCollection(Of String)
            Get
                Return m_oPinyins
            End Get
        End Property

        Private Shared Function GetReadings() As Dictionary(Of Integer, String())
            If s_hReadings IsNot Nothing Then Return s_hReadings
            Dim h As New Dictionary(Of Integer, String())
            Dim psi As New ProcessStartInfo("bzcat", UnihanFile) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.UTF8}
            Using p As Process = Process.Start(psi)
                Do
                    Dim line As String = p.StandardOutput.ReadLine()
                    If line Is Nothing Then Exit Do
                    Dim f As String() = line.Split(ControlChars.Tab)
                    If f.Length = 3 AndAlso f(1) = "kMandarin" Then
                        h(Integer.Parse(f(0).Substring(2), NumberStyles.HexNumber)) = f(2).Split(" "c)
                    End If
                Loop
                p.WaitForExit()
            End Using
            s_hReadings = h
            Return h
        End Function

        ' "zhōng" becomes "ZHONG1"; a reading without a tone mark gets 5.
        Private Shared Function ToNumbered(ByVal reading As String) As String
            Dim tone As Integer = 5
            Dim sb As New StringBuilder
            For Each c As Char In reading.Normalize(NormalizationForm.FormD)
                Select Case AscW(c)
                    Case &H304 : tone = 1
                    Case &H301 : tone = 2
                    Case &H30C : tone = 3
                    Case &H300 : tone = 4
                    Case &H308 : sb.Append("V")
                    Case Else : sb.Append(Char.ToUpperInvariant(c))
                End Select
            Next
            Return sb.ToString.Replace("UV", "V") & tone
        End Function
    End Class
End Namespace
