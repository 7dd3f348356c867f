Public Class StartTests

    <Fact>
    Public Sub Start_ListsActiveProjectsAndFirstControllersAndCreatesPacsTables()
        Using h As New FormHarness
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
            Assert.StartsWith("Error attempting to read data from database.  Err: Database 'MTL_Zulu_Project' does not exist. Make sure that the name is entered correctly.",
                              FormHarness.Answering(Sub() h.Form.cboProjects.Text = "Zulu").Single)
        End Using
    End Sub

End Class
