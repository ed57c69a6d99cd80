<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lays out the program folder as the start command does, so the windows' own paths lead to it
''' under MONO_IOMAP=all, and closes the dialogs that a test reaches.
''' </summary>
Public Module ProgramFolder
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "pview-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Prog As String = Path.Combine(Root, "C:", "Program Files (x86)", "pview")
    Public ReadOnly Data As String = Path.Combine(Prog, "data")

    ''' <summary>
    ''' Makes the folder once, closes every window a test left open and enters the folder root.
    ''' </summary>
    Public Sub Enter()
        If Not Directory.Exists(Data) Then
            Directory.CreateDirectory(Data)
            Directory.CreateDirectory(Path.Combine(Root, "C:", "Documents and Settings", "plotuser", "デスクトップ"))
            For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                If f.EndsWith(".dat") Or f.EndsWith(".txt") Then File.Copy(f, Path.Combine(Prog, Path.GetFileName(f)))
            Next
            Process.Start("ln", "-s ../.. """ & Path.Combine(Prog, "C:") & """").WaitForExit()
        End If
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Environment.CurrentDirectory = Root
    End Sub

    ''' <summary>
    ''' Runs action; each modal dialog it opens goes to answer, which must close it. Returns the
    ''' text of every dialog seen.
    ''' </summary>
    Public Function WithDialogs(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       texts.Add(If(field Is Nothing, f.Text, CStr(field.GetValue(f))))
                                       If answer Is Nothing Then f.Close() Else answer(f)
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Stop()
        Return texts
    End Function

    ''' <summary>
    ''' Calls a form's private handler, as its control's event would.
    ''' </summary>
    Public Sub Raise(ByVal target As Object, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {target, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Presses the button of a dialog whose text, less its mnemonic, is text.
    ''' </summary>
    Public Sub PressButton(ByVal parent As Control, ByVal text As String)
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then
                DirectCast(c, Button).PerformClick()
                Exit Sub
            End If
            PressButton(c, text)
        Next
    End Sub

    Public Function OpenPlots() As List(Of FormMPlot)
        Return Application.OpenForms.OfType(Of FormMPlot).ToList()
    End Function
End Module
