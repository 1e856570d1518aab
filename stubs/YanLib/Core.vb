' Stand-in for the YanLib library (YanLib.Core): only the members USBVirusKiller calls.
Imports System.Net
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Core

    Public Class FormSettings
        ''' <summary>
        ''' Places the form in the working area of targetScreen (the form's own screen when Nothing) by
        ''' alignment, and sets its border style, icon, maximize and minimize boxes and caption.
        ''' </summary>
        Public Shared Sub SetAttributes(ByVal form As Form, ByVal alignment As ContentAlignment, ByVal borderStyle As FormBorderStyle, ByVal icon As Icon, ByVal maximizeBox As Boolean, ByVal minimizeBox As Boolean, ByVal targetScreen As Screen, ByVal text As String)
            Dim area As Rectangle = If(targetScreen, Screen.FromControl(form)).WorkingArea
            ' ContentAlignment holds one bit per cell of a 3 x 3 grid, four bits to a row.
            Dim cell As Integer = CInt(Math.Log(alignment, 2))
            form.StartPosition = FormStartPosition.Manual
            form.Location = New Point(area.Left + (area.Width - form.Width) * (cell Mod 4) \ 2, area.Top + (area.Height - form.Height) * (cell \ 4) \ 2)
            form.FormBorderStyle = borderStyle
            form.Icon = icon
            form.MaximizeBox = maximizeBox
            form.MinimizeBox = minimizeBox
            form.Text = text
        End Sub
    End Class

    Public Class Generic
        ''' <summary>
        ''' The version of the program that calls this, as "1.0.0.0".
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function GetAppVersion() As String
            Return Assembly.GetCallingAssembly.GetName.Version.ToString
        End Function

        ''' <summary>
        ''' Ends the program's own process, whatever threads it still runs.
        ''' </summary>
        Public Shared Sub KillAppProcess()
            Process.GetCurrentProcess.Kill()
        End Sub
    End Class

    Public Class HttpWebResponseUtility
        ''' <summary>
        ''' Sends a GET request to url; timeout (ms), userAgent and cookies apply when given.
        ''' A failure surfaces as WebException.
        ''' </summary>
        Public Shared Function CreateGetHttpWebResponse(ByVal url As String, ByVal timeout As Integer?, ByVal userAgent As String, ByVal cookies As CookieCollection) As HttpWebResponse
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            If timeout.HasValue Then request.Timeout = timeout.Value
            If userAgent IsNot Nothing Then request.UserAgent = userAgent
            If cookies IsNot Nothing Then
                request.CookieContainer = New CookieContainer
                request.CookieContainer.Add(cookies)
            End If
            Return CType(request.GetResponse, HttpWebResponse)
        End Function
    End Class

    Public Class Dialogs
        ''' <summary>
        ''' Asks for a folder; returns it, or String.Empty when cancelled.
        ''' </summary>
        Public Shared Function FolderBrowserDialog(ByVal description As String, ByVal selectedPath As String, ByVal showNewFolderButton As Boolean) As String
            Using dialog As New FolderBrowserDialog With {.Description = description, .SelectedPath = selectedPath, .ShowNewFolderButton = showNewFolderButton}
                Return If(dialog.ShowDialog = DialogResult.OK, dialog.SelectedPath, String.Empty)
            End Using
        End Function
    End Class

End Namespace
