Public Class ProbeTests
    <Fact>
    Public Sub Probe()
        Dim f = My.Forms.DRAREBEXInterface
        f.Show()
        Application.DoEvents()
        Console.WriteLine("Visible=" & f.Visible & " TopLevel=" & f.TopLevel & " Start=" & f.cmdStartService.Enabled & " Save=" & f.cmdSaveSettings.Enabled)
        Dim caption As String = Nothing
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   Console.WriteLine("open: " & o.GetType().FullName & " " & o.Text)
                                   If o.GetType().Name = "MessageBoxForm" Then
                                       caption = o.Text
                                       t.Stop()
                                       o.DialogResult = DialogResult.Yes
                                   End If
                               Next
                           End Sub
        t.Start()
        f.txtFile_Server_OutputFileLocation.Text = "/tmp/probe_missing_dir"
        f.ActiveControl = f.txtFile_Server_OutputFileLocation
        f.ActiveControl = f.txtFile_Server_ServerName
        Console.WriteLine("caption=" & caption & " exists=" & IO.Directory.Exists("/tmp/probe_missing_dir"))
        AddHandler f.cmsDRAREBEXInterface.ItemClicked, Sub(s, e) Console.WriteLine("clicked: " & e.ClickedItem.ToString())
        Console.WriteLine("tostring: " & f.Restore.ToString())
        f.Restore.PerformClick()
        Console.WriteLine("after restore Visible=" & f.Visible & " TopLevel=" & f.TopLevel)
        f.Close()
        Console.WriteLine("after close Visible=" & f.Visible & " disposed=" & f.IsDisposed)
    End Sub
End Class
