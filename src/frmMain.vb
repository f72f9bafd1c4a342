' Runs a daily countdown to a chosen clock time and shuts the PC down through
' APIFunctions.ShutDownPC when it is reached. The hour, minute and AM/PM fields feed SaveDate,
' which turns them into the DateSetting moment. The timer tick measures the seconds left to that
' moment and moves it forward by days once it has passed. In the last WARNING_TIME seconds the
' tick drives frmWarning. The chosen time is read from a text file beside the executable on load
' and written back on close.
Imports System.IO
Imports System.Globalization


Public Class frmMain

    Private Const SETTING_FILENAME As String = "settings.ini"
    Private Const SECONDS_PER_DAY = 86400
    ''' <summary>
    ''' Besides setting the length of the warning window and the progress maximum, this value is the
    ''' divisor in FormatTime for both seconds per minute and minutes per hour, so changing it
    ''' changes that formatting too.
    ''' </summary>
    Private Const WARNING_TIME = 60

    ''' <summary>
    ''' Holds the next shutdown moment. SaveDate rebuilds it from the fields, and the tick advances
    ''' it a day at a time.
    ''' </summary>
    Dim DateSetting As New Date
    ''' <summary>
    ''' Shuts down after a Yes, whether or not the Enabled box is checked.
    ''' </summary>
    Private Sub cmdShutDownNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShutDownNow.Click
        If MsgBox("Ini akan shutdown PC Paman Segera. Harap simpan pekerjaan anda yang belum disimpan. Apakah Anda ingin melanjutkan?", MsgBoxStyle.YesNo, "Auto Shutdown") = MsgBoxResult.Yes Then
            Call APIFunctions.ShutDownPC()
        End If
    End Sub

   
    Private Sub tmrCountdown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCountdown.Tick

        Dim SecondsToCount As Long

        ' Now comes first, so the result is positive while the setting lies in the future.
        SecondsToCount = DateDiff(DateInterval.Second, Now, DateSetting)

        ' A setting that passed more than WARNING_TIME seconds ago moves on to the next day's time,
        ' a day at a time. For example, with the setting at 10:00 and the clock at 10:02, the
        ' difference is -120 seconds, which becomes 86280.
        While SecondsToCount < -WARNING_TIME
            SecondsToCount += SECONDS_PER_DAY
            DateSetting = DateAdd(DateInterval.Day, 1, DateSetting)
        End While

        If chkEnabled.Checked Then

            ' After the loop the count is never below -WARNING_TIME, so this branch covers the
            ' moment itself and up to a minute after it.
            If SecondsToCount <= 0 And SecondsToCount >= -WARNING_TIME Then
                lblTime.Text = "Shutdown Now"

                frmWarning.lblWarning.Text = "This PC is shutting down now..."
                frmWarning.cmdAbort.Enabled = False
                frmWarning.prg.Value = 0
                Call APIFunctions.ShutDownPC()

            ElseIf SecondsToCount <= WARNING_TIME And SecondsToCount > 0 Then
                ' With 45 seconds left, the label reads "Shutdown in 45seconds" and the warning
                ' bar stands at 45 of 60.
                lblTime.Text = "Shutdown in " & SecondsToCount & "seconds"
                NotifyIcon.Text = lblTime.Text

                ' The warning form is shown only once, and later ticks update only its contents.
                If (frmWarning.Visible = False) Then
                    frmWarning.Show()
                End If

                frmWarning.lblWarning.Text = "This PC Will Automatically shut down in" & " " & SecondsToCount & " " & "Seconds" & vbCrLf
                ' The bar holds the seconds remaining, so it empties as the deadline nears.
                frmWarning.prg.Value = SecondsToCount
                frmWarning.prg.Maximum = WARNING_TIME
                frmWarning.cmdAbort.Enabled = True
            Else
                ' The Else branch is reached only above WARNING_TIME seconds. For example, 3725
                ' seconds is shown as 1:02:05.
                lblTime.Text = "Shutdown in " & FormatTime(SecondsToCount)
                NotifyIcon.Text = lblTime.Text
            End If
        Else
            ' The date above is still advanced while disabled, so re-enabling counts to the next
            ' occurrence.
            lblTime.Text = ""
            NotifyIcon.Text = "Auto shutdown Dihentikan"
        End If

    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The settings are saved as the form closes, so the next start reloads the same time.
        frmWarning.Close()
        SaveSettings()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A scroll bar without TabStop leaves the focus in the field that its arrows step, as on
        ' Windows; Mono would move the focus to it on a click.
        GetType(Control).GetMethod("SetStyle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(vScrChange, New Object() {ControlStyles.Selectable, False})
        ' LoadSettings ends by calling SaveDate, so DateSetting is ready before the first tick.
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Reads only the first line and takes fixed positions from the "hh:mm AM" layout that
    ''' SaveSettings writes: characters 1–2, 4–5 and 7–8.
    ''' </summary>
    Private Sub LoadSettings()
        Dim FS As FileStream
        Dim SR As StreamReader
        Dim Settings As String
        Try
            FS = New FileStream(Application.StartupPath & "\" & SETTING_FILENAME, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            SR = New StreamReader(FS)
            Settings = SR.ReadLine() 'Read First Line
            SR.Close()
            FS.Close()
        Catch ex As Exception
            MsgBox("Unable to Save File - " & ex.ToString)
        Finally
            ' This runs even when the read failed. Empty fields then fail to convert in SaveDate,
            ' which resets the time to 12:00 AM.
            txtHour.Text = Mid(Settings, 1, 2)
            txtMin.Text = Mid(Settings, 4, 2)
            txtAMPM.Text = Mid(Settings, 7, 2)

            SaveDate()
        End Try
    End Sub


    ''' <summary>
    ''' Splits the total by repeated subtraction. For example, 125 seconds becomes 0:02:05.
    ''' </summary>
    Private Function FormatTime(ByVal seconds As Integer) As String
        Dim nHours As Integer
        Dim nMinutes As Integer

        While (seconds >= WARNING_TIME)

            seconds -= WARNING_TIME
            nMinutes += 1
        End While

        While (nMinutes >= WARNING_TIME)

            nMinutes -= WARNING_TIME
            nHours += 1
        End While



        Return String.Format("{0}:{1}:{2}", nHours, nMinutes.ToString.PadLeft(2, "0"), seconds.ToString.PadLeft(2, "0"))

    End Function


    Private Sub SaveSettings()
        Dim FS As FileStream
        Dim SW As StreamWriter

        Try
            ' FileMode.Create replaces any earlier contents with the single line below.
            FS = New FileStream(Application.StartupPath & "\" & SETTING_FILENAME, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            SW = New StreamWriter(FS)
            SW.WriteLine(AddZeros(txtHour.Text, 2) & ":" & AddZeros(txtMin.Text, 2) & " " & txtAMPM.Text)
            SW.Flush()
            SW.Close()
            FS.Close()

        Catch ex As Exception
            MsgBox("Unable to Open File - " & ex.ToString)
        Finally
           
        End Try
    End Sub

    ''' <summary>
    ''' Selecting the whole text on a click lets the next typed value replace it.
    ''' </summary>
    Private Sub txtAMPM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAMPM.Click
        txtAMPM.SelectAll()
    End Sub

    Private Sub txtHour_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHour.Click
        txtHour.SelectAll()
    End Sub

    Private Sub txtMin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMin.Click
        txtMin.SelectAll()
    End Sub
    Private Sub txtAMPM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAMPM.KeyPress
        ' Upper-casing the key first lets lower-case a, m and p through the check below.
        e.KeyChar = e.KeyChar.ToString.ToUpper

        If (Not e.KeyChar = "A" And Not e.KeyChar = "M" And Not e.KeyChar = "P" And Not e.KeyChar = vbBack) Then
            e.Handled = True
            Beep()
        End If
    End Sub

    Private Sub txtAMPM_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAMPM.LostFocus
        ' Any text other than AM or PM, including a partly typed "A", falls back to AM before the
        ' date is rebuilt.
        txtAMPM.Text = txtAMPM.Text.ToUpper

        If txtAMPM.Text <> "AM" And txtAMPM.Text <> "PM" Then
            txtAMPM.Text = "AM"

        End If


        SaveDate()
    End Sub
    ''' <summary>
    ''' Only digits and Backspace reach the text. The range is enforced on LostFocus.
    ''' </summary>
    Private Sub txtMin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMin.KeyPress
        If Not IsNumeric(e.KeyChar) Then
            If e.KeyChar <> vbBack Then

                e.Handled = True
                Beep()
            End If
        End If
    End Sub
    Private Sub txtMin_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMin.LostFocus
        ' Val keeps the leading digits, and AddZeros pads them, so "7" becomes "07". Anything
        ' above 59 is then capped.
        txtMin.Text = AddZeros(Val(txtMin.Text), 2)

        If Val(txtMin.Text) > 59 Then txtMin.Text = 59

        SaveDate()
    End Sub

    Private Sub txtHour_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtHour.KeyPress

        If Not IsNumeric(e.KeyChar) Then
            If e.KeyChar <> vbBack Then
                e.Handled = True
                Beep()
            End If
        End If
    End Sub

    Private Sub txtHour_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHour.LostFocus
        ' Same padding as minutes, with values above 12 capped at 12.
        txtHour.Text = AddZeros(Val(txtHour.Text), 2)
        If Val(txtHour.Text) > 12 Then txtHour.Text = 12
        SaveDate()
    End Sub

    ''' <summary>
    ''' Builds a day/month/year string from today's date and the entered time, then parses it
    ''' exactly in the invariant culture so the month name and AM/PM parse the same way under any
    ''' locale.
    ''' </summary>
    Private Sub SaveDate()
        Dim ds As String
        Try
            ds = _
                AddZeros(Now.Day, 2) & "/" & Now.ToString("MMM", CultureInfo.InvariantCulture) & "/" & Now.Year & " " _
                    & AddZeros(txtHour.Text, 2) & ":" & AddZeros(txtMin.Text, 2) & " " & txtAMPM.Text
            'Date Set to the settings date
            DateSetting = Date.ParseExact(ds, "dd/MMM/yyyy hh:mm tt", CultureInfo.InvariantCulture)
            'If time is already past by more than WARNING_TIME seconds then add extra day, as the countdown does
            If (DateDiff(DateInterval.Second, DateSetting, Now) > WARNING_TIME) Then
                ' A time more than WARNING_TIME seconds past today moves to tomorrow. A time just
                ' passed stays, so the tick can still shut down.
                DateSetting = DateAdd(DateInterval.Day, 1, DateSetting)
            End If

        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException
            ' An unconvertible or unparsable field resets the time to 12:00 AM. The recursive call
            ' then succeeds with those fixed values.
            MsgBox("The time data which has been saved is incorrect" & vbNewLine & _
                   "The time will be reset", MsgBoxStyle.Exclamation, "Unable to Load Time")
            txtHour.Text = "12"
            txtMin.Text = "00"
            txtAMPM.Text = "AM"
            SaveDate()

        End Try

    End Sub

    ''' <summary>
    ''' Text passed here is converted to Integer on the call, so "5" and 5 both give "05". Longer
    ''' numbers are returned unchanged.
    ''' </summary>
    Private Function AddZeros(ByVal iValue As Integer, ByVal Length As Integer) As String
        AddZeros = iValue

        Do Until Len(AddZeros) >= Length
            AddZeros = "0" & AddZeros
        Loop
    End Function

    Private Sub cmdSysTray_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSysTray.Click
        ' The form's icon goes to the tray icon while the window is hidden. A double-click
        ' restores the window and clears that icon.
        NotifyIcon.Icon = Me.Icon
        Me.Hide()

    End Sub

    Private Sub NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.DoubleClick
        Me.Show()
        NotifyIcon.Icon = Nothing

    End Sub

    ''' <summary>
    ''' The scroll bar rests at 1 as a neutral position. Its up arrow gives 0, which increments, and
    ''' its down arrow gives 2, which decrements, whichever field has focus.
    ''' </summary>
    Private Sub vScrChange_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vScrChange.ValueChanged

        If txtMin.Focused Then
            txtMin.SelectAll()

            ' The text is compared as a number. Minutes stay within 0–59, and hours below within
            ' 1–12.
            If vScrChange.Value = 2 And txtMin.Text > 0 Then
                txtMin.Text = AddZeros(txtMin.Text - 1, 2)

            ElseIf vScrChange.Value = 0 And txtMin.Text < 59 Then
                txtMin.Text = AddZeros(txtMin.Text + 1, 2)

            End If
        ElseIf txtHour.Focused Then
            txtHour.SelectAll()

            If vScrChange.Value = 2 And txtHour.Text > 1 Then
                txtHour.Text = AddZeros(txtHour.Text - 1, 2)

            ElseIf vScrChange.Value = 0 And txtHour.Text < 12 Then
                txtHour.Text = AddZeros(txtHour.Text + 1, 2)

            End If

        ElseIf txtAMPM.Focused Then
            txtAMPM.SelectAll()

            If vScrChange.Value = 2 Then
                txtAMPM.Text = "AM"
            ElseIf vScrChange.Value = 0 Then
                txtAMPM.Text = "PM"

            End If
        End If

        ' Returning to 1 lets the next click on either arrow register as a change. The event this
        ' raises matches none of the branches above.
        vScrChange.Value = 1

        ' The date is rebuilt only while the hour field holds at least two characters.
        If Len(txtHour.Text) > 1 Then
            SaveDate()
        End If

    End Sub
 
    ''' <summary>
    ''' Opens the link through the shell's default handler.
    ''' </summary>
    Private Sub cmdJoinCommunity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoinCommunity.Click
        Dim url As String = "http://www.shutdown-tools.example/"
        Try
            System.Diagnostics.Process.Start(url)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono cannot shell-execute a URL: hand it to the desktop's opener instead.
            System.Diagnostics.Process.Start("xdg-open", url)
        End Try
    End Sub
End Class
