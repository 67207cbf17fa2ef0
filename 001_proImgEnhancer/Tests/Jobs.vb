''' <summary>
''' Tests that drive frmMain, either through its built executable or by calling its private click
''' handlers by reflection. Each test runs in the fresh working folder the base class sets up. It
''' writes system.ini and places striped raw captures in C:/Infinite/RawAlarm. It then reads the one
''' result back from a C:/Infinite folder, deleting it, and checks each stripe's red value. A
''' message box is closed by a timer armed before the click, because the handler waits inside the
''' box's modal loop.
''' </summary>
Public Class Jobs
    Inherits Enhancer

    <Fact>
    Public Sub StartupPassTakesTheNewestCaptureIntoThePtFolder()
        ' The crop starts at x=10 and is 20 wide, so it takes the second and third stripes of a
        ' four-stripe capture. With min=300 and max=600, a grey level times three lands on the
        ' band's ends at Gray(100) and Gray(200).
        Settings("cx=10", "cy=2", "cw=20", "ch=6", "min=300", "max=600", "st=wb", "pt=Alarm2", "ts=")
        ' With no captures the run still exits with 0 and writes nothing.
        Assert.Equal(0, StartEnhancer())
        Assert.Empty(Directory.GetFiles("C:/Infinite/Alarm2"))
        Raw("Alarm_1.bmp", Gray(200), Gray(200), Gray(200), Gray(200))
        Raw("Alarm_2.bmp", Gray(100), Gray(150), Gray(200), Gray(100))
        ' Alarm_0 is written last, yet the expected stripes come from Alarm_2, so the pick follows
        ' the name and not the write order.
        Raw("Alarm_0.bmp", Gray(200), Gray(200), Gray(200), Gray(200))

        Assert.Equal(0, StartEnhancer())

        ' Gray(150) falls inside the band and turns white under wb. Gray(200) sits on max and
        ' turns black, which gives {255, 0} at the cropped size 20x6.
        Near({255, 0}, Result("Alarm2", New Size(20, 6)))
        ' Only the folder named by pt gets the result.
        Assert.Empty(Directory.GetFiles("C:/Infinite/Alarm1"))
    End Sub

    <Fact>
    Public Sub SaveSettingWritesTheBoxesAndReadsThemBack()
        Dim form As New frmMain()
        form.txtCX.Text = "1" : form.txtCY.Text = "2" : form.txtCW.Text = "30" : form.txtCH.Text = "4"
        form.txtMin.Text = "300" : form.txtMax.Text = "600"
        form.rbBlackOnWhite.Checked = True
        ' Armed before the click, since btnSave_Click does not return until its box is closed.
        Dim message = CloseMessageBox()

        Click(form, "btnSave_Click")

        Assert.Equal("Setting Has Been Saved Successfully.", message())
        ' Only these seven keys are written, and the BlackOnWhite button saves as st=bw.
        Assert.Equal({"cx=1", "cy=2", "cw=30", "ch=4", "min=300", "max=600", "st=bw"}, File.ReadAllLines("system.ini"))
        Assert.Equal({1, 2, 30, 4, 300, 600}, {"intCropX", "intCropY", "intCropWidth", "intCropHeight", "intScaleMin", "intScaleMax"}.Select(Function(f) CInt(Field(form, f))))
        Assert.Equal("BlackOnWhite", Field(form, "strStyle"))
    End Sub

    <Fact>
    Public Sub GetSettingFillsTheBoxesAndTheStyle()
        Settings("cx=1", "cy=2", "cw=30", "ch=4", "min=300", "max=600", "st=bw", "pt=Alarm2", "ts=")
        Dim form As New frmMain()

        Click(form, "btnGetSetting_Click")

        Assert.Equal({"1", "2", "30", "4", "300", "600"}, {form.txtCX, form.txtCY, form.txtCW, form.txtCH, form.txtMin, form.txtMax}.Select(Function(t) t.Text))
        Assert.True(form.rbBlackOnWhite.Checked)
        Assert.False(form.rbWhiteOnBlack.Checked)
    End Sub

    <Fact>
    Public Sub ExecuteMakesOnePassWithTheLoadedSettings()
        ' The crop takes the grey 150 and 100 stripes of a 30-wide capture. Under bw, 150 lies
        ' inside the band and goes to 0, while 100 sits on min and goes to 255. No ts line is
        ' needed.
        Settings("cx=10", "cy=0", "cw=20", "ch=10", "min=300", "max=600", "st=bw", "pt=Alarm1")
        Raw("Alarm_1.bmp", Gray(100), Gray(150), Gray(100))
        Dim form As New frmMain()
        Click(form, "btnGetSetting_Click")

        Click(form, "btnExecute_Click")

        Near({0, 255}, Result("Alarm1", New Size(20, 10)))
    End Sub

    <Fact>
    Public Sub ScaleButtonsStepTheBoxByTenAndLeaveNoNumberAlone()
        Dim form As New frmMain()
        form.txtMin.Text = "300" : form.txtMax.Text = "600"
        ' Each click moves the box by ten: 300 becomes 310, and 600 becomes 580 after two minus
        ' clicks.
        Click(form, "btnMinPlus_Click") : Click(form, "btnMaxMinus_Click") : Click(form, "btnMaxMinus_Click")
        Assert.Equal({"310", "580"}, {form.txtMin.Text, form.txtMax.Text})
        Click(form, "btnMinMinus_Click") : Click(form, "btnMaxPlus_Click")
        Assert.Equal({"300", "590"}, {form.txtMin.Text, form.txtMax.Text})

        ' Text that is not a number is left exactly as it was.
        form.txtMin.Text = "x" : form.txtMax.Text = ""
        Click(form, "btnMinPlus_Click") : Click(form, "btnMinMinus_Click") : Click(form, "btnMaxPlus_Click") : Click(form, "btnMaxMinus_Click")
        Assert.Equal({"x", ""}, {form.txtMin.Text, form.txtMax.Text})
    End Sub

    <Fact>
    Public Sub StartTakesEveryCaptureIntoTheAlarmFolder()
        ' pt names Alarm2, but Start writes into C:/Infinite/Alarm.
        Settings("cx=0", "cy=0", "cw=20", "ch=10", "min=300", "max=600", "st=wb", "pt=Alarm2")
        For i = 1 To 2
            ' Large enough that each pass takes more than the hundredth of a second that its name tells.
            Using bmp As New Bitmap(300, 300)
                Graphics.FromImage(bmp).Clear(Gray(150))
                bmp.Save("C:/Infinite/RawAlarm/Alarm_" & i & ".bmp", Imaging.ImageFormat.Bmp)
            End Using
        Next
        Dim form As New frmMain()
        Click(form, "btnGetSetting_Click")
        Dim message = CloseMessageBox()

        Click(form, "btnStart_Click")

        Assert.Equal("Done", message())
        ' The bar's maximum is the number of captures listed.
        Assert.Equal(2, form.ProgressBar1.Value)
        Assert.Equal(2, form.ProgressBar1.Maximum)
        Dim files = Directory.GetFiles("C:/Infinite/Alarm")
        Assert.Equal(2, files.Length)
        For Each f In files
            Using bmp As New Bitmap(f)
                Assert.Equal(New Size(20, 10), bmp.Size)
                ' Gray(150) lies inside the band, so under wb the middle comes out near white.
                Assert.True(bmp.GetPixel(10, 5).R > 215)
            End Using
        Next

        ' A second start lists each capture again and starts the bar again.
        message = CloseMessageBox()
        Click(form, "btnStart_Click")
        Assert.Equal("Done", message())
        Assert.Equal(4, form.ProgressBar1.Value)
    End Sub

    <Fact>
    Public Sub CustomMakesRedOf33WithGreenAbove45Black()
        Settings("cx=0", "cy=0", "cw=40", "ch=10", "min=300", "max=600", "st=wb", "pt=Alarm2")
        ' Only the first and last stripes have red 33 with green above 45. The 45-green and red-34
        ' stripes do not match.
        Raw("Alarm_1.bmp", Color.FromArgb(33, 46, 0), Color.FromArgb(33, 45, 0), Color.FromArgb(34, 200, 0), Color.FromArgb(33, 255, 255))
        Dim form As New frmMain()
        Click(form, "btnGetSetting_Click")

        Click(form, "Button1_Click")

        ' Matching pixels go black and the rest come out at 255, written to Alarm, not to pt.
        Near({0, 255, 255, 0}, Result("Alarm", New Size(40, 10)))
    End Sub
End Class
