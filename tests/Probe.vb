''' <summary>
''' The test assembly run as a program of its own, with a scratch HOME. "--save app|section|key|value"
''' saves settings and "--get app|section|key" prints them, as both programs keep them. Any other
''' arguments are the Downloader's: its express window is opened in this process as its start opens
''' it, the control named in PROBE_CLICK (if any) is clicked, and what the window shows is printed.
''' </summary>
Module Probe
    <STAThread>
    Sub Main(args() As String)
        Select Case If(args.Length > 0, args(0), "")
            Case "--save"
                For Each setting As String In args.Skip(1)
                    Dim part() As String = setting.Split("|"c)
                    SaveSetting(part(0), part(1), part(2), part(3))
                Next
            Case "--get"
                For Each setting As String In args.Skip(1)
                    Dim part() As String = setting.Split("|"c)
                    Console.WriteLine(GetSetting(part(0), part(1), part(2), ""))
                Next
            Case Else
                Dim form As New EvtaTix.frmExpress
                form.Show()
                Application.DoEvents()
                Dim click As String = Environment.GetEnvironmentVariable("PROBE_CLICK")
                If Not String.IsNullOrEmpty(click) Then
                    CType(form.Controls.Find(click, True)(0), Button).PerformClick()
                    Application.DoEvents()
                End If
                With form
                    Console.WriteLine("Text=" & .Text)
                    Console.WriteLine("Message=" & .lblMessage.Text)
                    Console.WriteLine("Version=" & .lblVersion.Text)
                    Console.WriteLine("Bundle=" & If(.lblBundleMessage.Visible, .lblBundleMessage.Text, ""))
                    Console.WriteLine("ck2016=" & .ck2016.Checked & "," & .ck2016.Enabled)
                    Console.WriteLine("ck2018=" & .ck2018.Checked & "," & .ck2018.Enabled)
                    Console.WriteLine("Hold=" & .radUpdateHold.Checked)
                    Console.WriteLine("Closed=" & .IsDisposed)
                End With
                Dim options As EvtaTix.clsCommandLine.CommandSwitches = EvtaTix.modMain.cmdOptions
                For Each field As Reflection.FieldInfo In options.GetType().GetFields()
                    Console.WriteLine("cmd." & field.Name & "=" & Convert.ToString(field.GetValue(options)))
                Next
        End Select
    End Sub
End Module
