''' <summary>
''' Tests how min, max and style map grey stripes, and how GetSetting reads system.ini. One form is
''' reused across rewritten settings, so each click picks up the newest file.
''' </summary>
Public Class Rules
    Inherits Enhancer

    <Fact>
    Public Sub TheBandIsStrictInBothStylesAndZeroLeavesThePixels()
        Raw("Alarm_1.bmp", Gray(100), Gray(101), Gray(199), Gray(200))
        Dim form As New frmMain()
        ' Grays 100 and 200 sit exactly on the band's ends and count as outside, while 101 and 199
        ' count as inside. With min=0 or max=-1 the greys pass through unchanged.
        For Each c In {({"st=wb", "min=300", "max=600"}, {0, 255, 255, 0}),
                       ({"st=bw", "min=300", "max=600"}, {255, 0, 0, 255}),
                       ({"st=bw", "min=0", "max=600"}, {100, 101, 199, 200}),
                       ({"st=wb", "min=300", "max=-1"}, {100, 101, 199, 200})}
            Settings({"cx=0", "cy=0", "cw=40", "ch=10", "pt=Alarm2"}.Concat(c.Item1).ToArray())
            Click(form, "btnGetSetting_Click")
            Click(form, "btnExecute_Click")
            Near(c.Item2, Result("Alarm2"))
        Next
    End Sub

    <Fact>
    Public Sub GetSettingMatchesTwoCharactersAndPassesOverWhatItCannotRead()
        Settings("cx=10", "ch=4", "st=wb")
        Dim form As New frmMain()
        Click(form, "btnGetSetting_Click")
        ' "c" is too short to match and is skipped. "cx=abc" shows in the box but leaves intCropX
        ' at 10. "style=bw" matches on its first two characters as the style.
        Settings("c", "cx=abc", "style=bw", "ch=9")

        Click(form, "btnGetSetting_Click")

        Assert.Equal("abc", form.txtCX.Text)
        Assert.Equal(10, Field(form, "intCropX"))
        Assert.Equal(9, Field(form, "intCropHeight"))
        Assert.Equal("BlackOnWhite", Field(form, "strStyle"))
        Assert.True(form.rbBlackOnWhite.Checked)
    End Sub
End Class
