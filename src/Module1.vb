Module Module1
    ' The radio's memory: one row per block, its 8 data bytes in columns 4-11.
    Public ReadData(131, 11) As Byte
    ' The receive band selected in Form1.ComboBox1, in MHz, and how many bands it lists.
    Public RXFQMin As Single, RXFQMax As Single
    Public Com1Max As Integer
    ' True when the program runs under a Chinese UI culture.
    Public LangFlag As Boolean = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "zh"
    ' The UI string table.
    Public LangStr(1528) As String

    ' The byte stored in the radio for one password character: its character code.
    Public Function MCodeWRITE(ByVal ch As String) As Byte
        Return Asc(ch)
    End Function
End Module
