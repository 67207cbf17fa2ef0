Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A working folder as run.sh lays it out, made the current folder, and a frmMain in it.
''' </summary>
Public Class Enhancer
    Implements IDisposable

    Shared ReadOnly Top As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Protected ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "enhancer-" & Guid.NewGuid().ToString("N"))
    ReadOnly home As String = Environment.CurrentDirectory

    Public Sub New()
        Using p = Process.Start(New ProcessStartInfo("bash", Path.Combine(Top, "scripts/run.sh") & " workdir " & Work) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Environment.CurrentDirectory = Work
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = home
        Directory.Delete(Work, True)
    End Sub

    ''' <summary>Writes system.ini; each line is "key=value".</summary>
    Protected Shared Sub Settings(ParamArray lines As String())
        File.WriteAllLines("system.ini", lines)
    End Sub

    ''' <summary>A raw capture whose vertical stripes, each ten pixels wide, have these colours.</summary>
    Protected Shared Sub Raw(name As String, ParamArray stripes As Color())
        Using bmp As New Bitmap(10 * stripes.Length, 10)
            For x = 0 To bmp.Width - 1
                For y = 0 To bmp.Height - 1
                    bmp.SetPixel(x, y, stripes(x \ 10))
                Next
            Next
            bmp.Save("C:/Infinite/RawAlarm/" & name, Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    Protected Shared Function Gray(value As Integer) As Color
        Return Color.FromArgb(value, value, value)
    End Function

    ''' <summary>The one result in the folder, removed, as the red value of each stripe's middle.</summary>
    Protected Shared Function Result(folder As String, Optional size As Size = Nothing) As Integer()
        Dim file = Directory.GetFiles("C:/Infinite/" & folder).Single()
        Assert.Matches("/Alarm_\d{4}-\d\d-\d\d_\d\d-\d\d-\d\d-\d\d\.jpg$", file)
        Using bmp As New Bitmap(New MemoryStream(IO.File.ReadAllBytes(file)))
            IO.File.Delete(file)
            If Not size.IsEmpty Then Assert.Equal(size, bmp.Size)
            Return Enumerable.Range(0, bmp.Width \ 10).Select(Function(i) CInt(bmp.GetPixel(10 * i + 5, bmp.Height \ 2).R)).ToArray()
        End Using
    End Function

    ''' <summary>Each stripe's red value is the expected one, give or take what the JPEG changes.</summary>
    Protected Shared Sub Near(expected As Integer(), reds As Integer())
        Assert.True(expected.Length = reds.Length AndAlso expected.Zip(reds, Function(e, r) Math.Abs(e - r) <= 30).All(Function(ok) ok), String.Join(",", reds))
    End Sub

    Protected Shared Sub Click(form As frmMain, handler As String)
        GetType(frmMain).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, EventArgs.Empty})
    End Sub

    Protected Shared Function Field(form As frmMain, name As String) As Object
        Return GetType(frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
    End Function

    ''' <summary>Closes, from inside its modal loop, the next message box, and gives its text.</summary>
    Protected Shared Function CloseMessageBox() As Func(Of String)
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                                   If box Is Nothing Then Return
                                   timer.Stop()
                                   text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
                                   box.Close()
                               End Sub
        timer.Start()
        Return Function() text
    End Function

    ''' <summary>The built enhancer, run from its start in the working folder, that tells of no error.</summary>
    Protected Function StartEnhancer() As Integer
        Using p = Process.Start(New ProcessStartInfo("mono", Path.Combine(Top, "001_proImgEnhancer/src/bin/Debug/net48/proImgEnhancer.exe")) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal("", p.StandardOutput.ReadToEnd())
            Assert.True(p.WaitForExit(60000))
            Return p.ExitCode
        End Using
    End Function
End Class
