''' <summary>
''' Checks how frmMain starts and how SQL_IF_MOST connects, against a local TDS server on a free
''' port. Through the harness, start-up must list the active projects, select the first project and
''' controller, and leave the three PACS tables in place. A project row whose database is missing
''' must show the server's own error text. The last test builds an SQL_IF_MOST directly: it first
''' fails against a listener that drops the connection, then succeeds once a server takes the same
''' port.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ListsActiveProjectsAndFirstControllersAndCreatesPacsTables()
        Using h As New FormHarness
            ' North is selected first, so its AXEs fill the controller combo, and no PACS
            ' controller exists yet.
            Assert.Equal({"North", "South"}, h.Form.cboProjects.Items.Cast(Of String).ToArray)
            Assert.Equal("North", h.Form.cboProjects.Text)
            Assert.Equal({"NAXE1", "NAXE2"}, h.Form.cboControllers.Items.Cast(Of String).ToArray)
            Assert.Equal("NAXE1", h.Form.cboControllers.Text)
            Assert.Equal(0, h.Form.cboPACCtrl.Items.Count)
            Assert.Equal({"PACS_Assoc_AXEs", "PACS_Ctrl_Def", "PACS_Data"},
                         h.Query("MTL_OCPCCMSTR", "select name from sysobjects where name like 'PACS%' order by name").ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub FailingStatement_ShowsTheServersErrorText()
        Using h As New FormHarness
            h.Query("MTL_OCPCCMSTR", "insert into projects values ('Zulu', 'Y')")
            h.Reopen()
            ' Zulu is active but has no MTL_Zulu_Project database, so choosing it must open
            ' exactly one message box. That box starts with the program's prefix followed by the
            ' server's message.
            Assert.StartsWith("Error attempting to read data from database.  Err: Database 'MTL_Zulu_Project' does not exist. Make sure that the name is entered correctly.",
                              FormHarness.Answering(Sub() h.Form.cboProjects.Text = "Zulu").Single)
        End Using
    End Sub

    <Fact>
    Public Sub Connection_HasNoBuiltInLoginAndOpensAgainAfterAFailedOpen()
        ' No login on the command line and none in the registry.
        SQL_IF_MOST.default_Username = ""
        SQL_IF_MOST.default_Password = ""
        ' With both defaults blank, the new object carries empty credentials and no built-in
        ' login.
        Dim conn As New SQL_IF_MOST
        Assert.Equal({"", ""}, {conn.UserName, conn.Password})

        ' The server is briefly unavailable: it closes the connection at once.
        Dim closing As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        closing.Start()
        ' Accepts one client and closes it at once, so the open fails before any query runs.
        closing.BeginAcceptTcpClient(Sub(r) closing.EndAcceptTcpClient(r).Close(), Nothing)
        Dim port = CType(closing.LocalEndpoint, Net.IPEndPoint).Port
        conn.ServerName = "127.0.0.1," & port
        conn.Database = "MTL_OCPCCMSTR"
        conn.SQLString = "select Name from projects where Active = 'Y'"
        Dim errMsg As String = Nothing
        ' RunSQL reports the failure by returning False and filling errMsg, not by throwing.
        Assert.False(conn.RunSQL(errMsg))
        Assert.StartsWith("Error establishing connection to database.", errMsg)
        closing.Stop()
        ' The client's pool keeps a failed open's error for some seconds; clearing it stands for that wait.
        Data.SqlClient.SqlConnection.ClearAllPools()

        ' A server now listens on the same port with fresh databases in a new temp folder. The
        ' same object with unchanged settings must connect again, and errMsg serves as the assert
        ' message if it does not.
        Dim server = SqlServerStandIn.TdsServer.Start(IO.Path.Combine(IO.Path.GetTempPath(), "axe_" & Guid.NewGuid.ToString("N")), port)
        Try
            Assert.True(conn.RunSQL(errMsg), errMsg)
            ' RetData gives the result rows, and at least one active project is expected.
            Assert.True(conn.RetData.Read())
        Finally
            server.Stop()
        End Try
    End Sub

End Class
