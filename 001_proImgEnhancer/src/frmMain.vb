Imports System.IO
Public Class frmMain
    ''' <summary>
    ''' The crop rectangle fields hold pixel offsets and sizes in the saved image. A width or height
    ''' of zero makes New Bitmap throw during the crop.
    ''' </summary>
    Dim intCropX As Integer
    Dim intCropY As Integer
    Dim intCropWidth As Integer
    Dim intCropHeight As Integer
    ''' <summary>
    ''' These bounds are compared against R+G+B, so useful values lie between 0 and 765.
    ''' </summary>
    Dim intScaleMin As Integer
    Dim intScaleMax As Integer
    Dim strStyle As String
    Dim strResultPath As String

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This default is set before GetSetting, so a "pt=" line in system.ini can replace it.
        ' Without such a line, results go to C:/Infinite/Alarm1/.
        strResultPath = "Alarm1"
        GetSetting()
        Process()
        End
    End Sub
    Private Sub Process()
        ' Since GetSetting() get All Required Data , We Starts reading Raws

        Dim di As New IO.DirectoryInfo("C:/Infinite/RawAlarm/")
        Dim aryFi As IO.FileInfo() = di.GetFiles("*.bmp")
        Dim fi As IO.FileInfo


        For Each fi In aryFi
            lstFile.Items.Add(fi.Name)
        Next

        ' This takes the last entry in lstFile, which also holds names added by earlier calls.
        ' With no capture listed there is nothing to process.
        If lstFile.Items.Count = 0 Then Exit Sub
        Dim lastItems As String = lstFile.Items(lstFile.Items.Count - 1).ToString


        Dim StrImagePath As String = "C:/Infinite/RawAlarm/" & lastItems
        picResult.Image = System.Drawing.Image.FromFile(StrImagePath)

        ' The pixels are recoloured on a Bitmap copy, and the copy is then shown in place of the
        ' loaded image.
        Dim imgMain As New Bitmap(picResult.Image)

        Dim i, j As Integer
        Dim colR, colG, colB As Integer
        Dim lngColorSum As Long = 0

        For i = 0 To imgMain.Width - 1
            For j = 0 To imgMain.Height - 1
                colR = imgMain.GetPixel(i, j).R
                colG = imgMain.GetPixel(i, j).G
                colB = imgMain.GetPixel(i, j).B

                ' The sum of the three channels ranges from 0 to 765. For example, (100,50,30)
                ' gives 180. With min 150 and max 300 it falls inside the band, but a sum of
                ' exactly 150 or 300 falls outside.
                lngColorSum = colR + colG + colB

                ' The band is strict on both ends. A min or max of 0 or less leaves every pixel
                ' unchanged.
                If intScaleMin > 0 And intScaleMax > 0 Then
                    If strStyle = "BlackOnWhite" Then
                        If lngColorSum > intScaleMin And lngColorSum < intScaleMax Then
                            imgMain.SetPixel(i, j, Color.FromArgb(0, 0, 0))
                        Else
                            imgMain.SetPixel(i, j, Color.FromArgb(255, 255, 255))
                        End If
                    ElseIf strStyle = "WhiteOnBlack" Then
                        If (lngColorSum > intScaleMin And lngColorSum < intScaleMax) Then
                            imgMain.SetPixel(i, j, Color.FromArgb(255, 255, 255))
                        Else
                            imgMain.SetPixel(i, j, Color.FromArgb(0, 0, 0))
                        End If
                    End If
                End If
            Next
        Next

        picResult.Image = imgMain


        Dim strSavingPath As String = ""
        Dim strPath As String = "C:/Infinite/" & strResultPath & "/"
        strSavingPath = strPath & "Alarm_" & Date.Now.ToString("yyyy-MM-dd_HH-mm-ss-ff") & ".jpg"
        ' The name carries the time down to hundredths of a second, for example
        ' Alarm_2000-01-31_13-05-09-42.jpg. The folder path is built from strResultPath.
        picResult.Image.Save(strSavingPath, System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim strResultFile As String = strSavingPath

        '' Crop Section
        Dim Source As Rectangle = New Rectangle(intCropX, intCropY, intCropWidth, intCropHeight)
        ' The crop reads back the JPEG that was just written rather than imgMain, so it works on
        ' the compressed pixels.
        Dim Image As Image = System.Drawing.Image.FromFile(strResultFile)
        Dim Destination As Bitmap = New Bitmap(Source.Width, Source.Height)

        Using g As Graphics = Graphics.FromImage(Destination)
            g.DrawImage(Image, New Rectangle(0, 0, Source.Width, Source.Height), Source, GraphicsUnit.Pixel)
            ' Image.FromFile keeps the file open until the image is disposed. Disposing it here,
            ' after DrawImage has copied the region, lets Destination.Save overwrite the same
            ' path.
            Image.Dispose()
            Destination.Save(strResultFile, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        '' End Of Crop Section
        ' End Of Processing part

    End Sub

    ''' <summary>
    ''' This repeats the same crop intQty times, overwriting strResultFile on each pass. intQty and
    ''' lngCropY are passed by value, so each recursive call gets its own decremented count and the
    ''' caller's values stay unchanged.
    ''' </summary>
    Private Sub ExtractAlarms(strResultFile As String, intQty As Integer, lngCropY As Long)

        '' Crop Section
        Dim Source As Rectangle = New Rectangle(intCropX, intCropY, intCropWidth, intCropHeight)
        Dim Image As Image = System.Drawing.Image.FromFile(strResultFile)
        Dim Destination As Bitmap = New Bitmap(Source.Width, Source.Height)

        Using g As Graphics = Graphics.FromImage(Destination)
            g.DrawImage(Image, New Rectangle(0, 0, Source.Width, Source.Height), Source, GraphicsUnit.Pixel)
            Image.Dispose()
            Destination.Save(strResultFile, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        lngCropY = lngCropY + intCropHeight
        intQty = intQty - 1
        ' The recursion ends when the count drops to zero or below, so an intQty of 1 or less
        ' gives a single crop.
        If intQty > 0 Then ExtractAlarms(strResultFile, intQty, lngCropY)
        '' End Of Crop Section

    End Sub


    Private Sub ProcessCustom()
        ' Since GetSetting() get All Required Data , We Starts reading Raws

        Dim di As New IO.DirectoryInfo("C:/Infinite/RawAlarm/")
        Dim aryFi As IO.FileInfo() = di.GetFiles("*.bmp")
        Dim fi As IO.FileInfo


        For Each fi In aryFi
            lstFile.Items.Add(fi.Name)
        Next

        If lstFile.Items.Count = 0 Then Exit Sub
        Dim lastItems As String = lstFile.Items(lstFile.Items.Count - 1).ToString

        Dim StrImagePath As String = "C:/Infinite/RawAlarm/" & lastItems
        picResult.Image = System.Drawing.Image.FromFile(StrImagePath)

        Dim imgMain As New Bitmap(picResult.Image)

        Dim i, j As Integer
        Dim colR, colG, colB As Integer
        Dim lngColorSum As Long = 0

        For i = 0 To imgMain.Width - 1
            For j = 0 To imgMain.Height - 1
                colR = imgMain.GetPixel(i, j).R
                colG = imgMain.GetPixel(i, j).G
                colB = imgMain.GetPixel(i, j).B

                lngColorSum = colR + colG + colB

                ' This rule ignores intScaleMin, intScaleMax and strStyle. A pixel turns black
                ' only when red is exactly 33 and green is above 45. For example, (33,60,0)
                ' becomes black while (33,45,0) and (34,90,0) become white.
                If colR = 33 And colG > 45 Then
                    imgMain.SetPixel(i, j, Color.FromArgb(0, 0, 0))
                Else
                    imgMain.SetPixel(i, j, Color.FromArgb(255, 255, 255))
                End If

            Next
        Next

        picResult.Image = imgMain


        Dim strSavingPath As String = ""
        ' The output folder here is fixed and does not follow strResultPath.
        Dim strPath As String = "C:/Infinite/Alarm/"
        strSavingPath = strPath & "Alarm_" & Date.Now.ToString("yyyy-MM-dd_HH-mm-ss-ff") & ".jpg"
        picResult.Image.Save(strSavingPath, System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim strResultFile As String = strSavingPath

        '' Crop Section
        Dim Source As Rectangle = New Rectangle(intCropX, intCropY, intCropWidth, intCropHeight)
        Dim Image As Image = System.Drawing.Image.FromFile(strResultFile)
        Dim Destination As Bitmap = New Bitmap(Source.Width, Source.Height)

        Using g As Graphics = Graphics.FromImage(Destination)
            g.DrawImage(Image, New Rectangle(0, 0, Source.Width, Source.Height), Source, GraphicsUnit.Pixel)
            Image.Dispose()
            Destination.Save(strResultFile, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        '' End Of Crop Section

        ' End Of Processing part

    End Sub
    ''' <summary>
    ''' The caller passes a file name relative to the RawAlarm folder.
    ''' </summary>
    Private Sub ProcessSelected(strLastItem As String)
        Dim StrImagePath As String = "C:/Infinite/RawAlarm/" & strLastItem
        picResult.Image = System.Drawing.Image.FromFile(StrImagePath)

        Dim imgMain As New Bitmap(picResult.Image)

        Dim i, j As Integer
        Dim colR, colG, colB As Integer
        Dim lngColorSum As Long = 0

        For i = 0 To imgMain.Width - 1
            For j = 0 To imgMain.Height - 1
                colR = imgMain.GetPixel(i, j).R
                colG = imgMain.GetPixel(i, j).G
                colB = imgMain.GetPixel(i, j).B

                lngColorSum = colR + colG + colB

                ' There is no check that the bounds are above zero here. With min and max both 0,
                ' no sum passes, so BlackOnWhite gives an all-white image and WhiteOnBlack an
                ' all-black one. If strStyle matches neither value, the pixels keep their original
                ' colours.
                If strStyle = "BlackOnWhite" Then
                    If lngColorSum > intScaleMin And lngColorSum < intScaleMax Then
                        imgMain.SetPixel(i, j, Color.FromArgb(0, 0, 0))
                    Else
                        imgMain.SetPixel(i, j, Color.FromArgb(255, 255, 255))
                    End If
                ElseIf strStyle = "WhiteOnBlack" Then
                    If (lngColorSum > intScaleMin And lngColorSum < intScaleMax) Then
                        imgMain.SetPixel(i, j, Color.FromArgb(255, 255, 255))
                    Else
                        imgMain.SetPixel(i, j, Color.FromArgb(0, 0, 0))
                    End If
                End If
            Next
        Next

        picResult.Image = imgMain


        Dim strSavingPath As String = ""
        Dim strPath As String = "C:/Infinite/Alarm/"
        strSavingPath = strPath & "Alarm_" & Date.Now.ToString("yyyy-MM-dd_HH-mm-ss-ff") & ".jpg"
        picResult.Image.Save(strSavingPath, System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim strResultFile As String = strSavingPath

        '' Crop Section
        Dim Source As Rectangle = New Rectangle(intCropX, intCropY, intCropWidth, intCropHeight)
        Dim Image As Image = System.Drawing.Image.FromFile(strResultFile)
        Dim Destination As Bitmap = New Bitmap(Source.Width, Source.Height)

        Using g As Graphics = Graphics.FromImage(Destination)
            g.DrawImage(Image, New Rectangle(0, 0, Source.Width, Source.Height), Source, GraphicsUnit.Pixel)
            Image.Dispose()
            Destination.Save(strResultFile, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        '' End Of Crop Section


    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' boolCheckGate returns True unconditionally, so the save always runs.
        Dim boolValue As Boolean = boolCheckGate()
        If boolValue Then
            ' "system.ini" is a relative path, so it resolves against the current working
            ' directory. The file is rewritten from scratch.
            Using sw As StreamWriter = New StreamWriter("system.ini")
                'Write a line of text
                sw.WriteLine("cx=" & txtCX.Text)
                sw.WriteLine("cy=" & txtCY.Text)
                sw.WriteLine("cw=" & txtCW.Text)
                sw.WriteLine("ch=" & txtCH.Text)
                sw.WriteLine("min=" & txtMin.Text)
                sw.WriteLine("max=" & txtMax.Text)
                ' No "pt=" line is written. After a save, a later start therefore uses the
                ' "Alarm1" default unless the file is edited by hand. If neither radio button is
                ' checked, no "st" line is written either, and strStyle keeps its last value.
                If rbBlackOnWhite.Checked Then
                    sw.WriteLine("st=bw")

                ElseIf rbWhiteOnBlack.Checked Then
                    sw.WriteLine("st=wb")

                End If
            End Using

            ' Reading the file back makes the fields match exactly what was just saved, since the
            ' processing routines read the fields and not the text boxes.
            GetSetting()

            MsgBox("Setting Has Been Saved Successfully.")
        Else
            MsgBox("Please Make Sure You Have Entered A Right Values Before Continue.")
        End If
    End Sub

    Public Function boolCheckGate() As Boolean

        Return True
    End Function

    Private Sub btnGetSetting_Click(sender As Object, e As EventArgs) Handles btnGetSetting.Click
        GetSetting()
    End Sub


    Private Sub GetSetting()
        ' If system.ini is missing, opening it throws out of this method. That includes the call
        ' made during form load.
        Using sr As New StreamReader("system.ini")
            Dim _line As String = sr.ReadLine
            While Not _line Is Nothing
                Try
                    ' Keys are matched on their first two characters, so "min" and "max" are told
                    ' apart by "mi" and "ma".
                    If _line.Substring(0, 2) = "cx" Then
                        ' Replace strips every occurrence of the prefix, not just the leading one.
                        txtCX.Text = _line.Replace("cx=", "")
                        ' The text box is set before CInt. A non-numeric value still shows in the
                        ' box, but the Catch below swallows the error and the field keeps its
                        ' previous value.
                        intCropX = CInt(txtCX.Text)

                    ElseIf _line.Substring(0, 2) = "cy" Then
                        txtCY.Text = _line.Replace("cy=", "")

                        intCropY = CInt(txtCY.Text)

                    ElseIf _line.Substring(0, 2) = "cw" Then
                        txtCW.Text = _line.Replace("cw=", "")
                        intCropWidth = CInt(txtCW.Text)

                    ElseIf _line.Substring(0, 2) = "ch" Then
                        txtCH.Text = _line.Replace("ch=", "")
                        intCropHeight = CInt(txtCH.Text)

                    ElseIf _line.Substring(0, 2) = "mi" Then
                        txtMin.Text = _line.Replace("min=", "")
                        intScaleMin = CInt(txtMin.Text)

                    ElseIf _line.Substring(0, 2) = "ma" Then
                        txtMax.Text = _line.Replace("max=", "")
                        intScaleMax = CInt(txtMax.Text)

                    ElseIf _line.Substring(0, 2) = "st" Then
                        ' The style is taken from the last two characters of the line, so only
                        ' values ending in "bw" or "wb" change it.
                        If _line.Substring(_line.Length - 2) = "bw" Then
                            strStyle = "BlackOnWhite"
                            rbBlackOnWhite.Checked = True
                            rbWhiteOnBlack.Checked = False
                        ElseIf _line.Substring(_line.Length - 2) = "wb" Then
                            strStyle = "WhiteOnBlack"
                            rbBlackOnWhite.Checked = False
                            rbWhiteOnBlack.Checked = True
                        End If
                    ElseIf _line.Substring(0, 2) = "pt" Then
                        strResultPath = _line.Replace("pt=", "")
                    End If
                Catch ex As Exception

                End Try
                _line = sr.ReadLine
            End While
        End Using
    End Sub

    Private Sub btnExecute_Click(sender As Object, e As EventArgs) Handles btnExecute.Click
        Process()
    End Sub


    Private Sub btnMinPlus_Click(sender As Object, e As EventArgs) Handles btnMinPlus.Click
        Try
            ' The buttons change only the text box. intScaleMin picks up the new value after a
            ' save, which re-reads the file. A non-numeric box makes CInt throw, and the click
            ' does nothing.
            txtMin.Text = CInt(txtMin.Text) + 10
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnMinMinus_Click(sender As Object, e As EventArgs) Handles btnMinMinus.Click
        Try
            txtMin.Text = CInt(txtMin.Text) - 10
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnMaxPlus_Click(sender As Object, e As EventArgs) Handles btnMaxPlus.Click
        Try
            ' This works the same way as the min buttons, but for intScaleMax.
            txtMax.Text = CInt(txtMax.Text) + 10
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnMaxMinus_Click(sender As Object, e As EventArgs) Handles btnMaxMinus.Click
        Try
            txtMax.Text = CInt(txtMax.Text) - 10
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Dim di As New IO.DirectoryInfo("C:/Infinite/RawAlarm/")
        Dim aryFi As IO.FileInfo() = di.GetFiles("*.bmp")
        Dim fi As IO.FileInfo


        For Each fi In aryFi
            lstFile.Items.Add(fi.Name)
        Next
        ' lstFile keeps names from earlier runs, so the count and the loop below include them too.
        ' A file listed twice is processed twice.
        ProgressBar1.Maximum = lstFile.Items.Count
        ProgressBar1.Value = 0

        For i As Integer = 0 To lstFile.Items.Count - 1

            ' Each call writes its own time-stamped JPEG to C:/Infinite/Alarm/.
            ProcessSelected(lstFile.Items(i).ToString)
            ProgressBar1.Value = ProgressBar1.Value + 1
        Next
        MsgBox("Done")

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' This runs the fixed red and green colour rule instead of the band taken from the
        ' settings.
        ProcessCustom()
    End Sub
End Class
