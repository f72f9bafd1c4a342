Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Runs the program's forms for one test on a thread of its own, so that each test gets new
''' default forms (My.Forms), and answers every MsgBox that opens, so that none waits for a click.
''' </summary>
Friend Module Ui

    ''' <summary>Runs action on a new UI thread; returns the text of each MsgBox it opened.</summary>
    Function Run(ByVal action As Action, Optional ByVal answer As String = "No") As List(Of String)
        Dim shown As New List(Of String)
        Dim failure As Exception = Nothing
        Dim uiThread As New Thread(
            Sub()
                Dim answering As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler answering.Tick, Sub() AnswerMessageBoxes(shown, answer)
                answering.Start()
                Try
                    action()
                Catch ex As Exception
                    failure = ex
                Finally
                    answering.Stop()
                    For Each f As Form In New ArrayList(Application.OpenForms)
                        f.Dispose()
                    Next
                End Try
            End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        uiThread.Join()
        If failure IsNot Nothing Then Throw New TargetInvocationException(failure)
        Return shown
    End Function

    ' Mono's MsgBox is a form of its own that keeps its text in msgbox_text.
    Private Sub AnswerMessageBoxes(ByVal shown As List(Of String), ByVal answer As String)
        For Each box As Form In New ArrayList(Application.OpenForms)
            If box.GetType().Name <> "MessageBoxForm" Then Continue For
            shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            For Each b As Control In box.Controls
                If b.Text = answer OrElse box.Controls.Count = 1 Then CType(b, Button).PerformClick() : Exit For
            Next
        Next
    End Sub

    ''' <summary>Writes settings.ini where LoadSettings reads it, holding the time minutesAhead from now.</summary>
    Sub WriteSettings(ByVal minutesAhead As Integer)
        ' A test that counts from the current minute must not see it turn over.
        If Now.Second >= 57 Then Thread.Sleep((61 - Now.Second) * 1000)
        WriteSettings(Now.AddMinutes(minutesAhead).ToString("hh:mm tt", CultureInfo.InvariantCulture))
    End Sub

    Sub WriteSettings(ByVal line As String)
        IO.File.WriteAllText(SettingsPath(), line & vbCrLf)
    End Sub

    Function SettingsPath() As String
        Return IO.Path.Combine(Application.StartupPath, "settings.ini")
    End Function

    ''' <summary>Raises a protected event method, as the control does when a user acts on it.</summary>
    Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As Object)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    <DllImport("libc")> Private Function capget(ByVal header As Integer(), ByVal data As Integer()) As Integer
    End Function
    <DllImport("libc")> Private Function capset(ByVal header As Integer(), ByVal data As Integer()) As Integer
    End Function

    ''' <summary>Takes CAP_SYS_BOOT out of this thread's effective capabilities.</summary>
    Sub DropRebootCapability()
        Dim header() As Integer = {&H20080522, 0}
        Dim data(5) As Integer
        Assert.Equal(0, capget(header, data))
        data(0) = data(0) And Not (1 << 22)
        Assert.Equal(0, capset(header, data))
    End Sub
End Module
