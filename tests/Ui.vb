Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the real forms as a user would: answers the dialogs they open and waits for their threads.
''' </summary>
Friend Module Ui

    ''' <summary>
    ''' Hands each modal form that opens on this thread to the next step, in order.
    ''' </summary>
    Friend Sub Answer(ByVal ParamArray steps() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(steps)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   ' The step runs from the dialog's message loop, not from inside the tick, so the
                                   ' timer keeps ticking in the dialogs that the step opens.
                                   timer.Stop()
                                   Dim [step] = pending.Dequeue()
                                   dialog.BeginInvoke(Sub()
                                                          If pending.Count > 0 Then timer.Start()
                                                          [step](dialog)
                                                      End Sub)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' A step that answers a message box with result and keeps its text in texts.
    ''' </summary>
    Friend Function Box(ByVal result As DialogResult, Optional ByVal texts As List(Of String) = Nothing) As Action(Of Form)
        Return Sub(dialog)
                   texts?.Add(CStr(Field(dialog, "msgbox_text")))
                   dialog.DialogResult = result
               End Sub
    End Function

    ''' <summary>
    ''' Pumps this thread's messages until done holds, for at most 20 seconds.
    ''' </summary>
    Friend Sub Pump(ByVal done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(20)
        While Not done() AndAlso Date.Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' The main form shown as the program shows it, once its version check has ended.
    ''' </summary>
    Friend Function ShowMain(Optional ByVal appInfoLink As String = "http://127.0.0.1:1/appsinfo.json") As FmUSBVirusKiller
        Environment.SetEnvironmentVariable("USBVIRUSKILLER_APPINFO_LINK", appInfoLink)
        Dim main As New FmUSBVirusKiller
        main.Show()
        Pump(Function() Not main.Text.Contains("Checking"))
        Return main
    End Function

    Friend Function Control(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single, T)
    End Function

    Friend Function Rows(ByVal log As Form) As String()
        Return log.Controls.OfType(Of ListView).Single.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray
    End Function

    Friend Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>
    ''' Calls a handler or method that the form keeps to itself.
    ''' </summary>
    Friend Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

End Module
