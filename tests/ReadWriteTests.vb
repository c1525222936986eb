' Run without parallelism: the tests share Module1's globals and the default Form1.
Public Class ReadWriteTests
    Private ReadOnly F As Form1

    ' A blank radio and a new default Form1 for each test.
    Public Sub New()
        ' Assigning Nothing disposes the default form, so the next read of Form1 creates a fresh
        ' one with the default band.
        Global.Analog1.My.MyProject.Forms.Form1 = Nothing
        F = Global.Analog1.My.MyProject.Forms.Form1
        ' Every byte of the 132 by 12 memory is set to 255, the same blank state Radio.Read gives
        ' when there is no file.
        For r As Integer = 0 To 131
            For c As Integer = 0 To 11
                ReadData(r, c) = 255
            Next
        Next
    End Sub

    ' Writes the bytes into one memory row, from column 4 on.
    Private Shared Sub SetRow(ByVal row As Integer, ByVal ParamArray bytes() As Byte)
        For i As Integer = 0 To bytes.Length - 1
            ReadData(row, 4 + i) = bytes(i)
        Next
    End Sub

    Private Function Cells(ByVal r As Integer) As Object()
        ' Reads columns 1 to 12 and skips the CH number in column 0.
        Return Enumerable.Range(1, 12).Select(Function(c) F.DGV.Item(c, r).Value).ToArray()
    End Function

    <Fact>
    Public Sub DecimalChannelsShowFrequenciesTonesAndFlags()
        ' Channel 1 is loaded from memory rows 7 and 8, and channel 2 from rows 9 and 10.
        SetRow(7, &H0, &H25, &H46, &H14, &H0, &H50, &H46, &H14)
        SetRow(8, &H85, &H8, &H23, &H80, &H12, 255, 255, 255)
        SetRow(9, &H0, &H25, &H46, &H14, &HFF, &HFF, &HFF, &HFF)
        SetRow(10, &H23, &HC0, &HFF, &HFF, &HEF, 255, 255, 255)
        ReadToLoad()
        Assert.Equal(New Object() {"144.62500", "88.5", "144.65000", "D023N", "ON", "OFF", "OFF", "OFF", "OFF", "OFF", "OFF", "ON"}, Cells(0))
        ' The FF bytes in row 9 leave channel 2's TX frequency empty.
        Assert.Equal(New Object() {"144.62500", "D023I", Nothing, "OFF", "OFF", "ON", "ON", "ON", "ON", "ON", "ON", "ON"}, Cells(1))
        ' Rows 11 and 12 are still blank, so channel 3 shows no RX frequency.
        Assert.Null(F.DGV.Item(1, 2).Value)
        Assert.Equal(New Object() {"OFF", 1, 2}, F.ComboBox14.Items.Cast(Of Object)().ToArray())
    End Sub

    <Fact>
    Public Sub FrequencyOutsideTheBandSelectsTheBandItFits()
        ' The 435.125 MHz frequency is outside the default 136-174 band, so loading is expected to
        ' switch ComboBox1, and its handler updates the limits.
        SetRow(7, &H0, &H25, &H51, &H43, &H0, &H25, &H51, &H43)
        SetRow(8, 255, 255, 255, 255, &H2, 255, 255, 255)
        ReadToLoad()
        Assert.Equal("400-480", F.ComboBox1.SelectedItem)
        Assert.Equal({400.0F, 480.0F}, {RXFQMin, RXFQMax})
        Assert.Equal("435.12500", F.DGV.Item(1, 0).Value)
    End Sub

    <Fact>
    Public Sub HexChannelsMirrorReceiveAndHideTones()
        SetRow(7, &H24, &HAE, &HDC, &H0, 1, 2, 3, 4)
        SetRow(8, 1, 2, 3, 4, &H0, 255, 255, 255)
        SetRow(9, &H0, &H0, &H0, &H80, 1, 2, 3, 4)
        SetRow(10, 1, 2, 3, 4, &H0, 255, 255, 255)
        ReadToLoad()
        Assert.Equal(New Object() {"144.62500", "Encrypted", "144.62500", "Encrypted"}, Cells(0).Take(4).ToArray())
        Assert.Equal("", F.DGV.Item(1, 1).Value)
        ' After loading, the first four data bytes of row 9 are expected to become 255, while its
        ' last four are kept.
        Assert.Equal(New Byte() {255, 255, 255, 255, 1, 2, 3, 4}, Enumerable.Range(4, 8).Select(Function(c) ReadData(9, c)).ToArray())
        ' LangFlag is a shared global, so Finally restores it even when the assertion fails.
        LangFlag = True
        Try
            ReadToLoad()
            Assert.Equal("加密", F.DGV.Item(2, 0).Value)
        Finally
            LangFlag = False
        End Try
    End Sub

    <Fact>
    Public Sub SettingsFollowTheirRows()
        SetRow(9, &H0, &H25, &H46, &H14, &H0, &H25, &H46, &H14)
        SetRow(10, 255, 255, 255, 255, &H2, 255, 255, 255)
        ' Settings come from rows 125, 126 and 131 and are checked by each combo's SelectedIndex.
        SetRow(125, &H57, 3, 4, 5, 6, 7, 1, 200)
        SetRow(126, 8, 9, 0, 0, 0, 1, 0, 0)
        SetRow(131, 3, 0, 0, 0, 0, 0, 0, 0)
        ReadToLoad()
        With F
            Assert.Equal({True, True, True}, {.CheckBox1.Checked, .CheckBox2.Checked, .CheckBox3.Checked})
            Assert.Equal({1, 1, 1, 0, 3, 5, 4, 7, 0, 6, 8, 9, 2}, {.ComboBox8, .ComboBox7, .ComboBox13, .ComboBox15, .ComboBox2, .ComboBox3, .ComboBox10, .ComboBox9, .ComboBox5, .ComboBox4, .ComboBox12, .ComboBox11, .ComboBox17}.Select(Function(c) c.SelectedIndex).ToArray())
            Assert.Equal(2, .ComboBox14.SelectedItem)
            ' The value 16 is out of ComboBox14's range, so loading is expected to rewrite it to
            ' 255 and show OFF.
            ReadData(125, 10) = 16
            ReadToLoad()
            Assert.Equal(255, ReadData(125, 10))
            Assert.Equal("OFF", .ComboBox14.SelectedItem)
        End With
    End Sub

    <Fact>
    Public Sub WriteMimaStoresOrClearsThePassword()
        ' The password is stored in row 123, columns 4 to 11.
        Dim password = Function() Enumerable.Range(4, 8).Select(Function(c) ReadData(123, c)).ToArray()
        ' Text in TextBox1 alone, with TextBox2 empty, leaves all eight bytes at 255.
        F.TextBox1.Text = "old"
        WRITEMIMA()
        Assert.Equal(Enumerable.Repeat(CByte(255), 8), password())
        ' TextBox2's characters are stored as their character codes, and the remaining bytes are
        ' padded with 255.
        F.TextBox2.Text = "ab12"
        WRITEMIMA()
        Assert.Equal(New Byte() {97, 98, 49, 50, 255, 255, 255, 255}, password())
        Assert.False(MIMACLEAR)
        ' When both boxes hold the same text, the password is cleared and MIMACLEAR is set.
        F.TextBox1.Text = "ab12"
        WRITEMIMA()
        Assert.Equal(Enumerable.Repeat(CByte(255), 8), password())
        Assert.True(MIMACLEAR)
    End Sub

    ' The radio's jobs, through Form1's buttons and the radio's stand-in file.
    <Fact>
    Public Sub ReadAndWriteButtonsGoThroughTheRadio()
        ' A temporary file keeps radio.bin untouched.
        Radio.File = IO.Path.GetTempFileName()
        Try
            SetRow(7, &H0, &H25, &H46, &H14, &H0, &H25, &H46, &H14)
            SetRow(8, 255, 255, 255, 255, &H2, 255, 255, 255)
            Radio.Write(ReadData)
            ' Row 7 is blanked after saving, so the check at Button1 passes only if Read reloads
            ' the data from the file.
            SetRow(7, 255, 255, 255, 255)
            ' PerformClick does nothing unless the button can be selected, which requires the form
            ' to be shown.
            F.Show()
            F.Button1.PerformClick()
            Assert.Equal("144.62500", F.DGV.Item(1, 0).Value)
            F.TextBox2.Text = "pw"
            F.Button2.PerformClick()
            ' ReadData is saved row by row, 12 bytes each, so row 123, column 4 begins at byte
            ' 1480.
            Assert.Equal(New Byte() {112, 119, 255}, IO.File.ReadAllBytes(Radio.File).Skip(123 * 12 + 4).Take(3).ToArray())
        Finally
            F.Close()
            IO.File.Delete(Radio.File)
        End Try
    End Sub
End Class
