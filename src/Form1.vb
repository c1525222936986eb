''' <summary>
''' Builds the channel editor window: a 16-row grid with five text columns and eight OFF/ON
''' drop-down columns, settings drop-downs filled with number ranges, a band selector, checkboxes,
''' two text boxes and Read and Write buttons. Read fills the shared ReadData memory through
''' Radio.Read, and ReadToLoad then shows it. Write runs WRITEMIMA on ReadData before Radio.Write
''' saves it. Choosing a band sets the shared RXFQMin and RXFQMax limits.
''' </summary>
Public Class Form1
    Inherits Form

    ' One row per channel: number, RX MHz, RX tone, TX MHz, TX tone, then eight OFF/ON flags.
    Friend DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend Column6, Column7, Column8, Column9, Column10, Column11, Column12, Column13 As New DataGridViewComboBoxColumn
    ' The receive band.
    Friend WithEvents ComboBox1 As New ComboBox
    Friend ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox7, ComboBox8, ComboBox9, ComboBox10, ComboBox11, ComboBox12, ComboBox13, ComboBox14, ComboBox15, ComboBox17 As New ComboBox
    Friend CheckBox1, CheckBox2, CheckBox3 As New CheckBox
    Friend TextBox1, TextBox2 As New TextBox
    Friend WithEvents Button1 As New Button With {.Text = "Read"}
    Friend WithEvents Button2 As New Button With {.Text = "Write"}
    Public CB1index As Integer

    Public Sub New()
        Text = "Analog1"
        Size = New Drawing.Size(900, 560)
        For Each h As String In {"CH", "RX MHz", "RX tone", "TX MHz", "TX tone"}
            ' The names come from the running column count, so the five text columns are Column1
            ' to Column5 at grid indexes 0 to 4.
            DGV.Columns.Add("Column" & DGV.Columns.Count + 1, h)
        Next
        For Each c As DataGridViewComboBoxColumn In {Column6, Column7, Column8, Column9, Column10, Column11, Column12, Column13}
            c.Items.AddRange("OFF", "ON")
            DGV.Columns.Add(c)
        Next
        For ch As Integer = 1 To 16
            DGV.Rows.Add(New Object() {ch})
        Next
        ' Each settings combo lists the values that its field can hold.
        Fill(0, 2, ComboBox7, ComboBox15)
        Fill(0, 4, ComboBox8, ComboBox13)
        Fill(0, 16, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox9, ComboBox10, ComboBox11, ComboBox12)
        Fill(1, 16, ComboBox17)
        ' ComboBox14 gets no items here; the tests expect its list of OFF, 1 and 2 to appear once
        ' memory is loaded.
        ComboBox14.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.Items.AddRange({"136-174", "400-480"})
        Com1Max = ComboBox1.Items.Count
        ' Setting SelectedIndex raises SelectedIndexChanged, so RXFQMin and RXFQMax start at 136
        ' and 174 before any read.
        ComboBox1.SelectedIndex = 0
        TextBox1.MaxLength = 8
        TextBox2.MaxLength = 8
        For Each c As CheckBox In {CheckBox1, CheckBox2, CheckBox3}
            c.AutoSize = True
        Next
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange({Button1, Button2, ComboBox1, ComboBox14, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox7, ComboBox8, ComboBox9, ComboBox10, ComboBox11, ComboBox12, ComboBox13, ComboBox15, ComboBox17, CheckBox1, CheckBox2, CheckBox3, TextBox1, TextBox2})
        ' The grid is added first, so the top-docked bar at the higher index is laid out first and
        ' the grid fills only the space below it.
        Controls.AddRange({DGV, bar})
    End Sub

    Private Shared Sub Fill(ByVal first As Integer, ByVal count As Integer, ByVal ParamArray boxes() As ComboBox)
        For Each c As ComboBox In boxes
            c.DropDownStyle = ComboBoxStyle.DropDownList
            c.Width = 50
            ' For example, Fill(1, 16, ...) adds 1 to 16, while Fill(0, 4, ...) adds 0 to 3.
            For v As Integer = first To first + count - 1
                c.Items.Add(v)
            Next
        Next
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Splitting on the hyphen and applying Val turns "400-480" into 400 and 480.
        Dim band() As String = Split(ComboBox1.SelectedItem, "-")
        RXFQMin = Val(band(0))
        RXFQMax = Val(band(1))
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Radio.Read(ReadData)
        ReadToLoad()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' WRITEMIMA runs first so that its changes to ReadData are in the bytes Radio.Write saves.
        WRITEMIMA()
        Radio.Write(ReadData)
    End Sub
End Class
