Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' Drives the interface as a user would: the form as My.Forms makes it, its message boxes
''' answered, and the shop database filled through the program's own Connection.
''' </summary>
Module FormTester

    ''' <summary>
    ''' A new main form, shown so that its Load handler runs.
    ''' </summary>
    Function ShowForm() As DRAREBEXInterface
        My.Forms.DRAREBEXInterface = Nothing
        Dim form As DRAREBEXInterface = My.Forms.DRAREBEXInterface
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Function NewFolder() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    End Function

    ''' <summary>
    ''' Points the form at a new output folder and returns the export file's path there.
    ''' </summary>
    Function UseNewOutputFolder(ByVal form As DRAREBEXInterface) As String
        form.txtFile_Server_OutputFileLocation.Text = Directory.CreateDirectory(NewFolder()).FullName
        Return Path.Combine(form.txtFile_Server_OutputFileLocation.Text, "DRAREBEXPaint.xml")
    End Function

    ''' <summary>
    ''' Clicks Send Now on the Frequency tab, where a user finds it, and reads the file it writes.
    ''' </summary>
    Function SendNow(ByVal form As DRAREBEXInterface) As XDocument
        Dim file As String = UseNewOutputFolder(form)
        form.tabDRAREBEXFile.SelectedIndex = 1
        form.tabFile_ServerFrequency.SelectedIndex = 1
        Assert.Empty(AnswerMessageBoxes(Sub() form.cmdSendDRAREBEXFileNow.PerformClick()))
        Return If(IO.File.Exists(file), XDocument.Load(file), Nothing)
    End Function

    ''' <summary>
    ''' Runs the action, answers each message box that it shows, and returns their captions.
    ''' </summary>
    Function AnswerMessageBoxes(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim captions As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           captions.Add(box.Text)
                                           box.DialogResult = answer
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return captions
    End Function

    ''' <summary>
    ''' Raises an event of a component through its protected On... method, as a user's click would.
    ''' </summary>
    Sub Raise(ByVal component As Object, ByVal raiser As String, ByVal e As EventArgs)
        component.GetType().GetMethod(raiser, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(component, {e})
    End Sub

    Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        Dim conn As New Connection
        Using cmd As New SqlCommand(sql, conn._connection)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
        conn.Close()
    End Sub

    ''' <summary>
    ''' Empties the shop database and gives it a company and the BL, PM and RL rates.
    ''' </summary>
    Sub NewShop()
        Execute("DELETE FROM CompanyInfo; DELETE FROM GenLedger; DELETE FROM Vehicle; DELETE FROM WorkOrder")
        Execute("INSERT INTO CompanyInfo (CompanyName, PhoneNumb) VALUES (@p0, @p1)", "Rodeo Body Shop", "(555) 123-4567")
        For Each ledger In {("BL", 52.5), ("PM", 31.0), ("RL", 48.0), ("XX", 99.0)}
            Execute("INSERT INTO GenLedger (GLCode, GLRate) VALUES (@p0, @p1)", ledger.Item1, ledger.Item2)
        Next
    End Sub

    ''' <summary>
    ''' Adds a work order and its vehicle; dates left Nothing stay NULL.
    ''' </summary>
    Sub AddOrder(ByVal number As Object, Optional ByVal refinishHours As Double = 2.5, Optional ByVal arrived As Object = Nothing, Optional ByVal started As Object = Nothing, Optional ByVal scheduledIn As Object = Nothing, Optional ByVal closed As Object = Nothing, Optional ByVal delivered As Object = Nothing, Optional ByVal completed As Object = Nothing, Optional ByVal year As Object = 2019)
        Static entry As Integer
        entry += 1
        Execute("INSERT INTO WorkOrder (EntryNumber, WorkOrderNumber, RefinishHours, Arrived, Started, ScheduledIn, Closed, Delivered, Completed, BodyHours, ContactLastName, ContactFirstName, InsuranceDescriptionL1, ServiceRep, PaintMaterial, GrandTotal) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15)", entry, number, refinishHours, arrived, started, scheduledIn, closed, delivered, completed, 3.0, "Doe", "Jane", "Acme Insurance", "Sam", 45.0, 1234.5)
        Execute("INSERT INTO Vehicle (WOID, PlateNumber, VIN, Year, Make, Model, PaintCode) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", entry, "ABC123", "1HGCM82633A004352", year, "Honda", "Accord", "NH578")
    End Sub

End Module
