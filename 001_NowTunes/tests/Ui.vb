Imports System.IO
Imports System.Reflection

''' <summary>
''' Drives the program's forms on the test's own thread, as a user would (Xvfb gives the display).
''' The program keeps NowTunes.ini and NPlist.dat in its folder, which is this test folder.
''' </summary>
Friend Module Ui

    Public ReadOnly IniFile As String = GetAppPath() & "NowTunes.ini"
    Public ReadOnly ListFile As String = GetAppPath() & "NPlist.dat"

    ''' <summary>Starts from no settings, no history and the given track list for the player.</summary>
    Public Sub Fresh(Optional ByVal tracks As String = "")
        For Each name As String In New String() {IniFile, ListFile}
            File.Delete(name)
        Next
        Dim list As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(list, tracks.Replace("|", ControlChars.Tab))
        Environment.SetEnvironmentVariable("ITUNES_TRACKS", list)
        Form1.list_count = 0
    End Sub

    Public Function ReadIni(ByVal section As String, ByVal key As String) As String
        Dim sb As New System.Text.StringBuilder(1024)
        Form1.GetPrivateProfileString(section, key, "<none>", sb, 1024UI, IniFile)
        Return sb.ToString()
    End Function

    Public Sub WriteIni(ByVal section As String, ByVal key As String, ByVal value As String)
        Form1.WritePrivateProfileString(section, key, value, IniFile)
    End Sub

    Public Function Open(Of T As Form)(ByVal form As T) As T
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Lets the window manager answer, for a while.</summary>
    Public Sub Pump()
        For i As Integer = 1 To 30
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Calls a private event handler of a form, such as a timer tick.</summary>
    Public Sub Raise(ByVal target As Object, ByVal handler As String)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {target, EventArgs.Empty})
    End Sub

    ''' <summary>Plays the action on the next modal window (dialog or message box) that opens.</summary>
    Public Sub OnDialog(ByVal action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal Then
                                           timer.Stop()
                                           action(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The text of a message box, as Mono's message box form holds it.</summary>
    Public Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>Answers the next message box with the given button and returns its text.</summary>
    Public Function AnswerMessage(ByVal click As Action, ByVal answer As DialogResult) As String
        Dim text As String = Nothing
        OnDialog(Sub(box)
                     text = MessageText(box)
                     box.DialogResult = answer
                 End Sub)
        click()
        Return text
    End Function

End Module
