''' <summary>
''' Converts the raw ReadData byte table into the form's channel grid and settings controls, and
''' writes the text from TextBox2 back into ReadData. ReadToLoad handles one grid row per channel,
''' decoding that channel's frequency, tone and flag bytes from two consecutive ReadData rows, then
''' fills check boxes and combo boxes from rows 125, 126 and 131. While filling the grid it rebuilds
''' ComboBox14, so the final selection step can match against the channels just found. NUMtoHEX
''' supplies the two-digit hex pieces that the decoding joins together. WRITEMIMA fills eight bytes
''' of row 123 and records in MIMACLEAR whether they were blanked.
''' </summary>
Module Module1_Read_Write
''' <summary>
''' Set by WRITEMIMA: True when the two text boxes matched and the eight row-123 bytes were all set
''' to 255; False when they were filled from TextBox2.
''' </summary>
Public MIMACLEAR As Boolean = False
''' <summary>
''' Stays True for the whole channel loop in ReadToLoad and is cleared before the settings controls
''' are assigned.
''' </summary>
Public ReadBeginL As Boolean = False
''' <summary>
''' Pads values below 16 with a leading zero so every byte gives exactly two hex digits, for example
''' 5 gives "05" and 171 gives "AB".
''' </summary>
Public Function NUMtoHEX(ByVal num As Integer) As String
    If num < 16 Then NUMtoHEX = Replace("0" + Hex(num), " ", "") Else NUMtoHEX = Replace(Hex(num), " ", "")
End Function
Public Sub ReadToLoad()
    Dim r As Integer, hexstrf As String, hexstrt As String, rxtone As String, txtone As String
    ' ComboBox14 is rebuilt as "OFF" at index 0 plus the 1-based number of each channel that has a
    ' frequency; the step at the end of ReadToLoad searches this list.
    Form1.ComboBox14.Items.Clear()
    Form1.ComboBox14.Items.Add("OFF")
    ReadBeginL = True
    For r = 0 To Form1.DGV.Rows.Count - 1
        ' Grid row r reads ReadData rows 2r+7 and 2r+8, for example rows 7 and 8 for r = 0. Bytes
        ' 7 down to 4 are joined most-significant first, so the frequency is stored low byte
        ' first.
        hexstrf = NUMtoHEX(ReadData(2 * (r + 1) + 5, 7)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 6)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 5)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 4))
        hexstrt = NUMtoHEX(ReadData(2 * (r + 1) + 5, 11)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 10)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 9)) + NUMtoHEX(ReadData(2 * (r + 1) + 5, 8))
        ' Bit 1 (mask 2) of byte 8 in the second row chooses the decoding. When it is set, the hex
        ' digits are read as decimal digits and tones are decoded. When it is clear, the value is
        ' real hex and the tone cells show the "Encrypted" label.
        If ((ReadData(2 * (r + 1) + 6, 8) And 2) \ 2) <> 0 Then
            ' All four bytes at 255 mean an empty channel.
            If hexstrf = "FFFFFFFF" Then
                Form1.DGV.Item(1, r).Value = Nothing
            Else
                Form1.ComboBox14.Items.Add(r + 1)
                ' Val reads the hex text as decimal digits, for example bytes 04 38 50 00 give
                ' "04385000", which is 4385000 / 100000 = 43.85.
                Dim rxfq As Single = Val(hexstrf) / 100000
                If rxfq >= RXFQMin And rxfq <= RXFQMax Then
                Else
                    ' Steps ComboBox1 through indexes 0 to Com1Max-1 and stops at the first one
                    ' after which rxfq lies within RXFQMin..RXFQMax. If none matches, the last
                    ' index stays selected.
                    For i As Integer = 0 To Com1Max - 1
                        Form1.CB1index = i
                        Form1.ComboBox1.SelectedIndex = i
                        If rxfq >= RXFQMin And rxfq <= RXFQMax Then Exit For
                    Next
                End If
                Form1.DGV.Item(1, r).Value = Format(Val(hexstrf) / 100000, "000.00000")
            End If
            If hexstrt = "FFFFFFFF" Then Form1.DGV.Item(3, r).Value = Nothing Else Form1.DGV.Item(3, r).Value = Format(Val(hexstrt) / 100000, "000.00000")
        Else
            If hexstrf = "FFFFFFFF" Then
                Form1.DGV.Item(1, r).Value = Nothing
            Else
                Form1.ComboBox14.Items.Add(r + 1)
                ' With the "&H" prefix, CInt parses the text as hex, for example "00A7D8C0" gives
                ' 11000000, shown as 110.00000.
                hexstrf = "&H" + hexstrf
                Try
                    Form1.DGV.Item(1, r).Value = Format(CInt(hexstrf) / 100000, "000.00000")
                Catch
                    Form1.DGV.Item(1, r).Value = ""
                    ReadData(2 * (r + 1) + 5, 4) = 255
                    ReadData(2 * (r + 1) + 5, 5) = 255
                    ReadData(2 * (r + 1) + 5, 6) = 255
                    ReadData(2 * (r + 1) + 5, 7) = 255
                    Continue For
                End Try
            End If
            ' In this branch the transmit column simply copies the receive value.
            Form1.DGV.Item(3, r).Value = Form1.DGV.Item(1, r).Value
        End If
        ' Only channels with a frequency get tone and flag cells.
        If Form1.DGV.Item(1, r).Value <> Nothing Then
            If ((ReadData(2 * (r + 1) + 6, 8) And 2) \ 2) <> 0 Then
                rxtone = NUMtoHEX(ReadData(2 * (r + 1) + 6, 5)) + NUMtoHEX(ReadData(2 * (r + 1) + 6, 4))
                txtone = NUMtoHEX(ReadData(2 * (r + 1) + 6, 7)) + NUMtoHEX(ReadData(2 * (r + 1) + 6, 6))
                If rxtone = "FFFF" Then
                    Form1.DGV.Item(2, r).Value = "OFF"
                Else
                    ' First hex digit 0 (or any digit other than 8 or C) is tenths in decimal, for
                    ' example "0885" gives "88.5". A leading 8 or C gives "D" plus the next three
                    ' digits with a suffix N or I, for example "8023" gives "D023N" and "C023"
                    ' gives "D023I".
                    If Left(rxtone, 1) = "0" Then
                        rxtone = Format(Val(rxtone) / 10, "0.0")
                    ElseIf Left(rxtone, 1) = "8" Then
                        rxtone = Replace("D" + Mid(rxtone, 2, 3) + "N", " ", "")
                    ElseIf Left(rxtone, 1) = "C" Then
                        rxtone = Replace("D" + Mid(rxtone, 2, 3) + "I", " ", "")
                    Else
                        rxtone = Format(Val(rxtone) / 10, "0.0")
                    End If
                    Form1.DGV.Item(2, r).Value = rxtone
                End If
                If txtone = "FFFF" Then
                    Form1.DGV.Item(4, r).Value = "OFF"
                Else
                    If Left(txtone, 1) = "0" Then
                        txtone = Format(Val(txtone) / 10, "0.0")
                    ElseIf Left(txtone, 1) = "8" Then
                        txtone = Replace("D" + Mid(txtone, 2, 3) + "N", " ", "")
                    ElseIf Left(txtone, 1) = "C" Then
                        txtone = Replace("D" + Mid(txtone, 2, 3) + "I", " ", "")
                    Else
                        txtone = Format(Val(txtone) / 10, "0.0")
                    End If
                    Form1.DGV.Item(4, r).Value = txtone
                End If
            Else
                ' LangFlag chooses between the Chinese and English label.
                If LangFlag Then
                    Form1.DGV.Item(2, r).Value = "加密"
                    Form1.DGV.Item(4, r).Value = "加密"
                Else
                    Form1.DGV.Item(2, r).Value = "Encrypted"
                    Form1.DGV.Item(4, r).Value = "Encrypted"
                End If
            End If
            ' Each mask isolates one bit of byte 8, and the integer division turns it into 0 or 1,
            ' which picks the first or second item of that column's list.
            Form1.DGV.Item(5, r).Value = Form1.Column6.Items((ReadData(2 * (r + 1) + 6, 8) And &H10) \ &H10)
            Form1.DGV.Item(6, r).Value = Form1.Column7.Items((ReadData(2 * (r + 1) + 6, 8) And &H8) \ &H8)
            Form1.DGV.Item(7, r).Value = Form1.Column8.Items((ReadData(2 * (r + 1) + 6, 8) And &H4) \ &H4)
            Form1.DGV.Item(8, r).Value = Form1.Column9.Items((ReadData(2 * (r + 1) + 6, 8) And &H1) \ &H1)
            Form1.DGV.Item(9, r).Value = Form1.Column10.Items((ReadData(2 * (r + 1) + 6, 8) And &H20) \ &H20)
            Form1.DGV.Item(10, r).Value = Form1.Column11.Items((ReadData(2 * (r + 1) + 6, 8) And &H40) \ &H40)
            Form1.DGV.Item(11, r).Value = Form1.Column12.Items((ReadData(2 * (r + 1) + 6, 8) And &H80) \ &H80)
            Form1.DGV.Item(12, r).Value = Form1.Column13.Items((ReadData(2 * (r + 1) + 6, 8) And &H2) \ &H2)
        End If
    Next
    ReadBeginL = False
    With Form1
        ' And leaves 0 or the mask value, and any nonzero result converts to True.
        .CheckBox1.Checked = (ReadData(125, 4) And 2)
        .CheckBox2.Checked = (ReadData(125, 4) And 1)
        .CheckBox3.Checked = (ReadData(126, 9) And 1)


        ' Each combo box gets its index from a bit field or a whole byte, for example byte &H0B
        ' gives (&H0B And &HC) \ 4 = 2. If the index is out of range the assignment throws, and
        ' the catch resets the selection to -1 and then to 0.
        Try
            .ComboBox8.SelectedIndex = (ReadData(125, 4) And &HC) \ 4 '静噪电平
        Catch
            .ComboBox8.SelectedIndex = -1
            .ComboBox8.SelectedIndex = 0
        End Try
        Try
            .ComboBox7.SelectedIndex = (ReadData(125, 4) And &H40) \ 64 '静噪类型 0,1
        Catch
            .ComboBox7.SelectedIndex = -1
            .ComboBox7.SelectedIndex = 0
        End Try
        Try
            .ComboBox13.SelectedIndex = (ReadData(125, 4) And &H30) \ 16 '搜索延时 秒
        Catch ex As Exception
            .ComboBox13.SelectedIndex = -1
            .ComboBox13.SelectedIndex = 0
        End Try
        Try
            .ComboBox2.SelectedIndex = ReadData(125, 5) 'VFO增减
        Catch
            .ComboBox2.SelectedIndex = -1
            .ComboBox2.SelectedIndex = 0
        End Try
        Try
            .ComboBox3.SelectedIndex = ReadData(125, 7)
        Catch
            .ComboBox3.SelectedIndex = -1
            .ComboBox3.SelectedIndex = 0
        End Try
        Try
            .ComboBox4.SelectedIndex = ReadData(125, 8)
        Catch
            .ComboBox4.SelectedIndex = -1
            .ComboBox4.SelectedIndex = 0
        End Try
        Try
            .ComboBox5.SelectedIndex = ReadData(125, 11)
        Catch
            .ComboBox5.SelectedIndex = -1
            .ComboBox5.SelectedIndex = 0
        End Try
        Try
            .ComboBox15.SelectedIndex = (ReadData(125, 4) And &H80) \ 128
        Catch
            .ComboBox15.SelectedIndex = -1
            .ComboBox15.SelectedIndex = 0
        End Try
        Try
            .ComboBox10.SelectedIndex = ReadData(125, 6) 'PTT
        Catch ex As Exception
            .ComboBox10.SelectedIndex = -1
            .ComboBox10.SelectedIndex = 0
        End Try
        Try
            .ComboBox9.SelectedIndex = ReadData(125, 9)
        Catch ex As Exception
            .ComboBox9.SelectedIndex = -1
            .ComboBox9.SelectedIndex = 0
        End Try
        Try
            .ComboBox12.SelectedIndex = ReadData(126, 4)
        Catch ex As Exception
            .ComboBox12.SelectedIndex = -1
            .ComboBox12.SelectedIndex = 0
        End Try
        Try
            .ComboBox11.SelectedIndex = ReadData(126, 5)
        Catch ex As Exception
            .ComboBox11.SelectedIndex = -1
            .ComboBox11.SelectedIndex = 0
        End Try
        Try
            ' A stored value above zero is 1-based, so it is shifted down by one.
            If ReadData(131, 4) > 0 Then
                .ComboBox17.SelectedIndex = ReadData(131, 4) - 1
            Else
                .ComboBox17.SelectedIndex = ReadData(131, 4) + LangStr(1528)
            End If
        Catch ex As Exception
            .ComboBox17.SelectedIndex = -1
            .ComboBox17.SelectedIndex = 0
        End Try
        ' Values 0 to 15 are 0-based channel numbers, matched against the item equal to value + 1,
        ' for example 3 selects item 4. If that channel had no frequency, nothing matches and the
        ' selection is left unchanged. Larger values are rewritten as 255 and "OFF" is selected.
        If ReadData(125, 10) <= 15 Then
            For i As Integer = 0 To .ComboBox14.Items.Count - 1
                If Val(.ComboBox14.Items(i)) = ReadData(125, 10) + 1 Then
                    .ComboBox14.SelectedIndex = i
                    Exit For
                End If
            Next
        Else
            ReadData(125, 10) = 255
            .ComboBox14.SelectedIndex = 0
        End If
    End With
End Sub


''' <summary>
''' Returns at once when TextBox2 is empty. Otherwise it writes row 123, columns 4 to 11.
''' </summary>
Public Sub WRITEMIMA()
    Dim Imii As Integer, Jjj As Integer
    If Form1.TextBox2.Text = "" Then Exit Sub
    ' When both text boxes match, all eight bytes become 255 and MIMACLEAR is set.
    If Form1.TextBox1.Text = Form1.TextBox2.Text Then
        For Jjj = 1 To 8
            ReadData(123, 3 + Jjj) = 255
        Next Jjj
        MIMACLEAR = True
    Else
        MIMACLEAR = False
        ' Each character of TextBox2 is encoded by MCodeWRITE into consecutive columns starting at
        ' 4. The remaining columns up to 11 are filled with 255, for example three characters fill
        ' columns 4 to 6 and leave 7 to 11 at 255.
        For Imii = 1 To Len(Form1.TextBox2.Text)
            ReadData(123, 3 + Imii) = MCodeWRITE(Mid(Form1.TextBox2.Text, Imii, 1))
        Next Imii
        For Imii = Len(Form1.TextBox2.Text) + 1 To 8
            ReadData(123, 3 + Imii) = 255
        Next Imii
    End If
End Sub
End Module
