''' <summary>
''' Playlist column settings. Row n (0 to 6) is the playlist page's column n: [PlayList] Disp0n is "1"
''' when the column shows, and Item0n is the index into Form1.playitemlist of what it shows. Form1.SaveListHtml
''' reads both. OK writes all the keys; Cancel writes none.
''' </summary>
Public Class Form4

    ' Columns that show when Disp0n is absent, as SaveListHtml assumes.
    Private ReadOnly DefaultDisp() As Long = {1, 1, 1, 1, 0, 1, 0}

    Private Function Rows() As CheckBox()
        Return New CheckBox() {CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7}
    End Function

    Private Function Items() As ComboBox()
        Return New ComboBox() {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6, ComboBox7}
    End Function

    Private Function GetINIValue(ByVal KEY As String, ByVal Def As String) As String
        Dim sb As New System.Text.StringBuilder(256)
        Form1.GetPrivateProfileString("PlayList", KEY, Def, sb, Convert.ToUInt32(sb.Capacity), GetAppPath() & "NowTunes.ini")
        Return sb.ToString()
    End Function

    Private Sub Form4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim readString As String
        Dim checks() As CheckBox = Rows()
        Dim lists() As ComboBox = Items()
        For i As Integer = 0 To 6
            lists(i).Items.AddRange(Form1.playitemlist)
            readString = GetINIValue("Disp0" & i, "")
            checks(i).Checked = readString = "1" Or (readString = "" And DefaultDisp(i) = 1)
            readString = GetINIValue("Item0" & i, CStr(i))
            If IsNumeric(readString) AndAlso CLng(readString) >= 0 AndAlso CLng(readString) <= 6 Then
                lists(i).SelectedIndex = CInt(readString)
            Else
                lists(i).SelectedIndex = i
            End If
        Next
    End Sub

    ''' <summary>
    ''' OK. Button1 carries DialogResult.OK, so the dialog closes after this handler.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim checks() As CheckBox = Rows()
        Dim lists() As ComboBox = Items()
        For i As Integer = 0 To 6
            Form1.WritePrivateProfileString("PlayList", "Disp0" & i, IIf(checks(i).Checked, "1", "0"), GetAppPath() & "NowTunes.ini")
            Form1.WritePrivateProfileString("PlayList", "Item0" & i, CStr(lists(i).SelectedIndex), GetAppPath() & "NowTunes.ini")
        Next
    End Sub

End Class
