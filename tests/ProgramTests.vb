Imports System.Windows.Forms
Imports WindowsApplication1
Imports WindowsApplication1.My
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One test for each thing the program does, through its own forms as a user drives them.</summary>
Public Class ProgramTests

    ''' <summary>
    ''' Read afresh on each access, so inside a Run action it gives that thread's default frmMain,
    ''' which the next Run replaces with a new one.
    ''' </summary>
    Private Shared ReadOnly Property Main As frmMain
        Get
            Return MyProject.Forms.frmMain
        End Get
    End Property

    Private Shared ReadOnly Property Warning As frmWarning
        Get
            Return MyProject.Forms.frmWarning
        End Get
    End Property

    ''' <summary>
    ''' Private instance field of frmMain, reached through reflection so tests can read the target
    ''' time it holds after loading, or overwrite it to put the target in the past without waiting
    ''' for the clock.
    ''' </summary>
    Private Shared ReadOnly DateSetting As Reflection.FieldInfo = GetType(frmMain).GetField("DateSetting", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    Private Shared Sub Tick()
        ' Calls the timer's OnTick directly, so the countdown advances exactly one step per call
        ' and no test waits on the timer interval.
        Raise(Main.tmrCountdown, "OnTick", EventArgs.Empty)
    End Sub

    ''' <summary>Opens the main window with the time minutesAhead from now, ticks Enabled, and lets one tick pass.</summary>
    Private Shared Sub ShowEnabled(ByVal minutesAhead As Integer)
        ' Settings are written before Show because loading the form reads them. Enabled is ticked
        ' only once the form is up, and one Tick then fills in the label and tray text.
        WriteSettings(minutesAhead)
        Main.Show()
        Main.chkEnabled.Checked = True
        Tick()
    End Sub

    <Fact>
    Sub StartOpensTheMainWindowAsASingleInstance()
        Dim shown = Run(
            Sub()
                WriteSettings("07:05 PM")
                Dim app As New MyApplication()
                ' OnCreateMainForm is the hook the application framework calls at startup to
                ' assign MainForm; invoking it by hand checks that wiring without starting a
                ' message loop.
                GetType(MyApplication).GetMethod("OnCreateMainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(app, Nothing)
                Dim props = GetType(MyApplication).GetProperties(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Assert.True(CBool(props.First(Function(p) p.Name = "IsSingleInstance").GetValue(app)))
                Dim form = CType(props.First(Function(p) p.Name = "MainForm").GetValue(app), Form)
                Assert.Same(Main, form)
                form.Show()
                Assert.Equal("K - Auto Shutdown", form.Text)
                Assert.NotNull(form.Icon)
                Assert.Equal(New Drawing.Size(307, 80), Main.PictureBox1.Size)
            End Sub)
        ' An empty list means startup opened no MsgBox.
        Assert.Empty(shown)
    End Sub

    <Fact>
    Sub LoadSettingsRestoresTheSavedTime()
        Dim shown = Run(
            Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                Assert.Equal({"07", "05", "PM"}, {Main.txtHour.Text, Main.txtMin.Text, Main.txtAMPM.Text})
            End Sub)
        Assert.Empty(shown)
    End Sub

    <Fact>
    Sub GarbledOrMissingSettingsResetToMidnight()
        ' Runs once with an unreadable time and once with no file at all. Both fall back to 12:00
        ' AM, but a missing file opens two boxes, not one, with the incorrect-time message last.
        For Each missing In {False, True}
            Dim shown = Run(
                Sub()
                    WriteSettings("ab:cd XY")
                    If missing Then IO.File.Delete(SettingsPath())
                    Main.Show()
                    Assert.Equal({"12", "00", "AM"}, {Main.txtHour.Text, Main.txtMin.Text, Main.txtAMPM.Text})
                End Sub)
            Assert.StartsWith("The time data which has been saved is incorrect", shown.Last())
            Assert.Equal(If(missing, 2, 1), shown.Count)
        Next
    End Sub

    <Fact>
    Sub ClosingSavesTheTime()
        Run(Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                ' The hour is typed unpadded; closing saves it as "09", keeping the hh:mm tt
                ' layout the loader expects.
                Main.txtHour.Text = "9"
                Main.txtMin.Text = "30"
                Main.Close()
            End Sub)
        Assert.Equal({"09:30 PM"}, IO.File.ReadAllLines(SettingsPath()))
    End Sub

    <Fact>
    Sub TypedFieldsAreFilteredAndBoundedOnLeaving()
        Run(Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                ' Numeric fields refuse letters by marking the key handled. The AM/PM field
                ' refuses other letters, but turns a lowercase p into P and lets it through.
                Dim letter As New KeyPressEventArgs("x"c), digit As New KeyPressEventArgs("7"c)
                Raise(Main.txtHour, "OnKeyPress", letter)
                Raise(Main.txtMin, "OnKeyPress", digit)
                Assert.True(letter.Handled)
                Assert.False(digit.Handled)
                Dim refused As New KeyPressEventArgs("x"c), raised As New KeyPressEventArgs("p"c)
                Raise(Main.txtAMPM, "OnKeyPress", refused)
                Raise(Main.txtAMPM, "OnKeyPress", raised)
                Assert.True(refused.Handled)
                Assert.Equal("P"c, raised.KeyChar)
                Assert.False(raised.Handled)

                ' Bounds apply only when a field is left, so each value is followed by a focus
                ' move. Minute 75 becomes 59, "MP" becomes AM, a typed 7 becomes 07, and hour 15
                ' becomes 12.
                Main.txtHour.Focus()
                Main.txtHour.Text = "15"
                Main.txtMin.Focus()
                Main.txtMin.Text = "75"
                Main.txtAMPM.Focus()
                Main.txtAMPM.Text = "MP"
                Main.txtHour.Focus()
                Main.txtHour.Text = "7"
                Main.txtMin.Focus()
                Assert.Equal({"07", "59", "AM"}, {Main.txtHour.Text, Main.txtMin.Text, Main.txtAMPM.Text})
                Main.txtHour.Focus()
                Main.txtHour.Text = "15"
                Main.txtMin.Focus()
                Assert.Equal("12", Main.txtHour.Text)
            End Sub)
    End Sub

    ' A left click on the up (or down) arrow, as the scroll bar receives it from the window system.
    Private Shared Sub ClickArrow(ByVal up As Boolean)
        ' Two pixels from the top lands on the up arrow; three from the bottom lands on the down
        ' arrow.
        Dim y = If(up, 2, Main.vScrChange.Height - 3)
        Main.vScrChange.Refresh() ' Mono places the arrows when it paints them.
        For Each msg In {&H201, &H202}
            ' A down then an up message make one click. wParam 1 marks the left button held, and
            ' lParam packs x = 5 in its low 16 bits and y in its high 16.
            Raise(Main.vScrChange, "WndProc", Message.Create(Main.vScrChange.Handle, msg, New IntPtr(1), New IntPtr(y << 16 Or 5)))
        Next
    End Sub

    <Fact>
    Sub ArrowsStepTheFocusedFieldWithinItsRange()
        Run(Sub()
                ' 12:59 AM puts the minute and hour at the top of their ranges. An up arrow on
                ' minute 58 stops at 59 rather than going past it, and an up arrow on hour 12
                ' leaves 12.
                WriteSettings("12:59 AM")
                Main.Show()
                Main.txtMin.Focus()
                ClickArrow(up:=False)
                Assert.Equal("58", Main.txtMin.Text)
                ClickArrow(up:=True)
                ClickArrow(up:=True)
                Assert.Equal("59", Main.txtMin.Text)
                Main.txtHour.Focus()
                ClickArrow(up:=True)
                Assert.Equal("12", Main.txtHour.Text)
                ClickArrow(up:=False)
                Assert.Equal("11", Main.txtHour.Text)
                Main.txtAMPM.Focus()
                ClickArrow(up:=True)
                Assert.Equal("PM", Main.txtAMPM.Text)
                ClickArrow(up:=False)
                Assert.Equal("AM", Main.txtAMPM.Text)
            End Sub)
    End Sub

    <Fact>
    Sub EnabledCountsDownInTheLabelAndTray()
        Run(Sub()
                ShowEnabled(120)
                ' Seconds may pass between writing the time and the tick, so the count may read
                ' 2:00:00 or anything down to 1:59:00. WriteSettings waits out the end of a minute
                ' so the minute itself cannot turn over.
                Assert.Matches("^Shutdown in (1:59:[0-5]\d|2:00:00)$", Main.lblTime.Text)
                Assert.Equal(Main.lblTime.Text, Main.NotifyIcon.Text)
                Main.chkEnabled.Checked = False
                Tick()
                Assert.Equal("", Main.lblTime.Text)
                Assert.Equal("Auto shutdown Dihentikan", Main.NotifyIcon.Text)
            End Sub)
        ' A time that has passed moves on a day, and on again when the clock runs a day past it.
        Run(Sub()
                ' A time two minutes ago has passed today, so loading must set the target about a
                ' day ahead, which the range allows for.
                WriteSettings(-2)
                Main.Show()
                Assert.InRange(CDate(DateSetting.GetValue(Main)), Now.AddDays(1).AddMinutes(-3), Now.AddDays(1))
                ' With the target a day and two minutes in the past, the tick must carry it
                ' forward to a day less two minutes ahead. That reads 23:58 or, once seconds pass,
                ' 23:57.
                DateSetting.SetValue(Main, Now.AddDays(-1).AddMinutes(-2))
                Main.chkEnabled.Checked = True
                Tick()
                Assert.Matches("^Shutdown in 23:5[78]:[0-5]\d$", Main.lblTime.Text)
            End Sub)
    End Sub

    <Fact>
    Sub TheLastMinuteOpensTheWarning()
        Run(Sub()
                ' A target in the current minute leaves at most 60 seconds. That opens the
                ' warning, whose progress bar holds the seconds left, the same number as in its
                ' text.
                ShowEnabled(1)
                Assert.True(Warning.Visible)
                Dim left = Warning.prg.Value
                Assert.InRange(left, 1, 60)
                Assert.Contains(" " & left & " Seconds", Warning.lblWarning.Text)
                Assert.True(Warning.cmdAbort.Enabled)
            End Sub)
    End Sub

    <Fact>
    Sub AbortCancelsThePendingShutdown()
        Dim shown = Run(
            Sub()
                ShowEnabled(1)
                Warning.cmdAbort.PerformClick()
                Assert.False(Main.chkEnabled.Checked)
                Assert.False(Warning.Visible)
                Tick()
                Assert.Equal("", Main.lblTime.Text)
            End Sub)
        Assert.Empty(shown)
    End Sub

    <Fact>
    Sub TheSetTimePowersOff()
        Dim shown = Run(
            Sub()
                ' A target of the current minute gives a count of zero or below, which shows
                ' Shutdown Now and leaves the warning with no abort button.
                ShowEnabled(0)
                Assert.Equal("Shutdown Now", Main.lblTime.Text)
                Assert.Equal("This PC is shutting down now...", Warning.lblWarning.Text)
                Assert.False(Warning.cmdAbort.Enabled)
            End Sub)
        Assert.Empty(shown)
    End Sub

    <Fact>
    Sub ACountOfMinusSixtyStaysInTheShutdownWindow()
        Run(Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                Main.chkEnabled.Checked = True
                ' Sixty seconds past the target must still count as the shutdown moment, not as a
                ' time that has passed.
                DateSetting.SetValue(Main, Now.AddSeconds(-60))
                Tick()
                Assert.Equal("Shutdown Now", Main.lblTime.Text)
            End Sub)
    End Sub

    <Fact>
    Sub ShutdownNowAsksAndARefusalShowsTheSystemMessage()
        ' "No" declines the confirmation box. "Yes" goes ahead, and with the reboot capability
        ' dropped the shutdown call fails, so its error text appears as a second box.
        For Each answer In {"No", "Yes"}
            Dim shown = Run(
                Sub()
                    WriteSettings("07:05 PM")
                    Main.Show()
                    DropRebootCapability()
                    Main.cmdShutDownNow.PerformClick()
                End Sub, answer)
            Assert.StartsWith("Ini akan shutdown PC", shown.First())
            If answer = "No" Then
                Assert.Single(shown)
            Else
                Assert.Equal(2, shown.Count)
                Assert.StartsWith("ExitWindowsEx - A required privilege is not held by the client.", shown(1))
            End If
        Next
    End Sub

    <Fact>
    Sub TheTrayButtonHidesTheWindowUntilTheIconIsDoubleClicked()
        Run(Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                ' Hiding to the tray hands the window's icon to the tray icon. A double click
                ' restores the window and clears the tray icon again.
                Main.cmdSysTray.PerformClick()
                Assert.False(Main.Visible)
                Assert.Same(Main.Icon, Main.NotifyIcon.Icon)
                Raise(Main.NotifyIcon, "OnDoubleClick", EventArgs.Empty)
                Assert.True(Main.Visible)
                Assert.Null(Main.NotifyIcon.Icon)
            End Sub)
    End Sub

    <Fact>
    Sub JoinCommunityHandsTheUrlOn()
        Run(Sub()
                WriteSettings("07:05 PM")
                Main.Show()
                ' Only checks that the click raises no exception on the UI thread.
                Main.cmdJoinCommunity.PerformClick()
            End Sub)
    End Sub
End Class
