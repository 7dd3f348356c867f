Imports System.ComponentModel

Public Class AssignmentTests

    ''' <summary>PAC1 with two IP addresses, %R 100-200 and %Q 10-20 saved for North/NAXE1, and NAXE1's tags listed.</summary>
    Private Shared Function Opened(Optional ByVal extraSql As String = Nothing) As FormHarness
        Dim h As New FormHarness
        h.Query("MTL_OCPCCMSTR", "insert into PACS_Ctrl_Def (PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2, IPAddr3, IPAddr4) values ('PAC1', 3, 7, '127.0.0.1', '127.0.0.2', '', '')")
        h.Query("MTL_OCPCCMSTR", "insert into PACS_Assoc_AXEs (PACSName, AssocProj, AssocAXE, StartAI, EndAI, StartDI, EndDI) values ('PAC1', 'North', 'NAXE1', 100, 200, 10, 20)")
        If extraSql IsNot Nothing Then h.Query("MTL_OCPCCMSTR", extraSql)
        h.Reopen()
        h.Form.btnGetData.PerformClick()
        Return h
    End Function

    Private Shared Sub SelectTags(ByVal h As FormHarness, ByVal tags As String())
        For Each item As ListViewItem In h.Form.ListView1.Items
            item.Selected = tags.Contains(item.Text)
        Next
    End Sub

    ''' <summary>Drops the selected tags on a list with the register space that ListView1_MouseMove hands to DoDragDrop.</summary>
    Private Shared Function Drop(ByVal h As FormHarness, ByVal target As ListView, ByVal space As String, ByVal ParamArray tags() As String) As List(Of String)
        SelectTags(h, tags)
        Dim enter As New DragEventArgs(New DataObject(DataFormats.StringFormat, space), 1, 0, 0, DragDropEffects.All, DragDropEffects.None)
        FormHarness.Raise(target, "OnDragEnter", enter)
        Assert.Equal(DragDropEffects.All, enter.Effect)
        Return FormHarness.Answering(Sub() FormHarness.Raise(target, "OnDragDrop", New DragEventArgs(enter.Data, 0, 0, 0, DragDropEffects.All, DragDropEffects.All)))
    End Function

    Private Shared Function MouseMoveMessages(ByVal h As FormHarness, ByVal ParamArray tags() As String) As List(Of String)
        SelectTags(h, tags)
        Return FormHarness.Answering(Sub() FormHarness.Raise(h.Form.ListView1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 10, 10, 0)))
    End Function

    Private Shared Sub SetArea(ByVal f As frmMain, ByVal qStart As String, ByVal qEnd As String, ByVal rStart As String, ByVal rEnd As String)
        f.txtPCQStart.Text = qStart
        f.txtPCQEnd.Text = qEnd
        f.txtPCRStart.Text = rStart
        f.txtPCREnd.Text = rEnd
    End Sub

    <Fact>
    Public Sub ReservedArea_RefusesBadValuesAndOverlapsThenSavesTheRow()
        Using h = Opened("insert into PACS_Assoc_AXEs (PACSName, AssocProj, AssocAXE, StartAI, EndAI, StartDI, EndDI) values ('PAC1', 'South', 'SAXE1', 150, 250, 30, 40)")
            Dim f = h.Form
            For Each bad In {({f.txtPCQStart, "abc", "The %Q start start value must be numeric."}), ({f.txtPCREnd, "32001", "The %R end start value must between 1 and 32000"}),
                             ({f.txtPCRStart, "0", "The %R start start value must between 1 and 32000"})}
                Dim box = CType(bad(0), TextBox)
                box.Text = CStr(bad(1))
                Dim e As New CancelEventArgs
                Assert.Equal({CStr(bad(2))}, FormHarness.Answering(Sub() FormHarness.Raise(box, "OnValidating", e)))
                Assert.True(e.Cancel)
                box.Text = ""
            Next

            SetArea(f, "10", "20", "100", "200")
            Assert.Equal({"This range of %R addresses conflicts with the range used in the SAXE1 controller in the South project." & vbCr & vbCr & "Change the values and save the data."},
                         FormHarness.Answering(Sub() f.btnSaveAXE.PerformClick()))
            SetArea(f, "35", "45", "300", "400")
            Assert.StartsWith("This range of %Q addresses conflicts with the range used in the SAXE1 controller",
                              FormHarness.Answering(Sub() f.btnSaveAXE.PerformClick()).Single)
            ' A range inside another's, and another controller's range in the same project, conflict too.
            SetArea(f, "50", "60", "160", "170")
            Assert.StartsWith("This range of %R addresses conflicts with the range used in the SAXE1 controller",
                              FormHarness.Answering(Sub() f.btnSaveAXE.PerformClick()).Single)
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Assoc_AXEs (PACSName, AssocProj, AssocAXE, StartAI, EndAI, StartDI, EndDI) values ('PAC1', 'North', 'NAXE2', 500, 600, 70, 80)")
            SetArea(f, "50", "60", "550", "700")
            Assert.StartsWith("This range of %R addresses conflicts with the range used in the NAXE2 controller in the North project.",
                              FormHarness.Answering(Sub() f.btnSaveAXE.PerformClick()).Single)
            SetArea(f, "50", "60", "300", "400")
            Assert.Empty(FormHarness.Answering(Sub() f.btnSaveAXE.PerformClick()))
            Assert.False(f.btnSaveAXE.Enabled)
            Assert.Equal({"300|400|50|60"}, h.Query("MTL_OCPCCMSTR", "select StartAI, EndAI, StartDI, EndDI from PACS_Assoc_AXEs where AssocAXE = 'NAXE1'").ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub Drop_AssignsAddressesInTheSavedRanges()
        Using h = Opened()
            Dim f = h.Form
            Assert.Empty(Drop(h, f.lvwQTags, "0", "NAXE1_RUN", "PUMP1_START"))
            Assert.Empty(Drop(h, f.lvwQTags, "1", "PUMP1_OK"))
            Assert.Equal({"North|NAXE1|NAXE1_RUN|00019|000012|W", "North|NAXE1|PUMP1_START|00018|000013|W", "North|NAXE1|PUMP1_OK|00010|100007|R"}, h.Rows(f.lvwQTags))

            Assert.Empty(Drop(h, f.lvwRTags, "4", "NAXE1_TEMP", "SETPOINT1", "SETPOINT1_RE", "TOTAL_CTR"))
            Assert.Empty(Drop(h, f.lvwRTags, "3", "FLOW1", "LEVEL1"))
            Assert.Equal({"North|NAXE1|NAXE1_TEMP|00199|400130 F|W", "North|NAXE1|SETPOINT1|00198|400123|W", "North|NAXE1|SETPOINT1_RE|00104|400124|R",
                          "North|NAXE1|TOTAL_CTR|00197|400125|W", "North|NAXE1|FLOW1|00105|300022 F|R", "North|NAXE1|LEVEL1|00107|300021|R"}, h.Rows(f.lvwRTags))
            Assert.True(f.btnSave.Enabled)
            Assert.False(f.btnBuild.Enabled)

            ' Tags already assigned are skipped.
            Assert.Empty(Drop(h, f.lvwRTags, "3", "LEVEL1"))
            Assert.Equal(6, f.lvwRTags.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Drag_RefusedWithItsMessage()
        Using h = Opened()
            Dim f = h.Form
            Assert.Equal({"All tags being mapped must be in the same register space."}, MouseMoveMessages(h, "LEVEL1", "SETPOINT1"))

            For Each list In {f.lvwQTags, f.lvwRTags}
                Dim enter As New DragEventArgs(New DataObject(DataFormats.StringFormat, If(list Is f.lvwQTags, "3", "1")), 1, 0, 0, DragDropEffects.All, DragDropEffects.None)
                FormHarness.Raise(list, "OnDragEnter", enter)
                Assert.Equal(DragDropEffects.None, enter.Effect)
            Next

            f.txtPCQEnd.Text = ""
            Assert.Equal({"You must complete the starting and ending addresses for this controller before you can continue."}, MouseMoveMessages(h, "LEVEL1"))
            f.txtPCQEnd.Text = "11"
            Assert.StartsWith("The starting adress and end address have changed.", MouseMoveMessages(h, "LEVEL1").Single)
            f.txtPCRStart.Text = "201"
            f.btnSaveAXE.PerformClick()
            Assert.Equal({"The start address of the %R registers must be less than the end address."}, MouseMoveMessages(h, "LEVEL1"))

            ' %Q 10-11 leaves one write address; %R 100-105 leaves 104 and 105 for one float.
            SetArea(f, "10", "11", "100", "105")
            f.btnSaveAXE.PerformClick()
            Assert.Equal({"Insufficient room to add all %Q tags."}, Drop(h, f.lvwQTags, "0", "NAXE1_RUN", "PUMP1_START"))
            Assert.Equal({"North|NAXE1|NAXE1_RUN|00010|000012|W"}, h.Rows(f.lvwQTags))
            Assert.Equal({"Insufficient room to add all %R tags."}, Drop(h, f.lvwRTags, "4", "NAXE1_TEMP", "SETPOINT1"))
            Assert.Equal({"North|NAXE1|NAXE1_TEMP|00104|400130 F|W"}, h.Rows(f.lvwRTags))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteKey_RemovesRowsAndFreesBothRegistersOfAFloat()
        Using h = Opened()
            Dim f = h.Form
            Drop(h, f.lvwRTags, "4", "NAXE1_TEMP")
            Drop(h, f.lvwQTags, "0", "NAXE1_RUN")
            f.btnSave.PerformClick()
            f.lvwRTags.Items(0).Selected = True
            FormHarness.Raise(f.lvwRTags, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            f.lvwQTags.Items(0).Selected = True
            FormHarness.Raise(f.lvwQTags, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            Assert.Empty(f.lvwRTags.Items)
            Assert.Empty(f.lvwQTags.Items)
            Assert.True(f.btnSave.Enabled)

            Drop(h, f.lvwRTags, "4", "SETPOINT1", "TOTAL_CTR")
            Drop(h, f.lvwQTags, "0", "NAXE1_RUN")
            Assert.Equal({"00200", "00199"}, f.lvwRTags.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text).ToArray)
            Assert.Equal("00019", f.lvwQTags.Items(0).SubItems(3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Save_ReplacesThePacsDataRowsWithBothLists()
        Using h = Opened("insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%R', 'North', 'NAXE2', 'PRESS2', 150, '300040', 'R')")
            Dim f = h.Form
            f.lvwRTags.Items(0).Selected = True
            FormHarness.Raise(f.lvwRTags, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            Drop(h, f.lvwQTags, "1", "PUMP1_OK")
            Drop(h, f.lvwRTags, "3", "FLOW1")
            f.btnSave.PerformClick()
            Assert.Equal({"PAC1|%Q|North|NAXE1|PUMP1_OK|10|100007|R", "PAC1|%R|North|NAXE1|FLOW1|104|300022 F|R"},
                         h.Query("MTL_OCPCCMSTR", "select PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag from PACS_Data order by DataType").ToArray)
            Assert.False(f.btnSave.Enabled)
            Assert.True(f.btnBuild.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingPacsController_ListsItsSavedRowsAndMarksTheirAddressesUsed()
        Using h = Opened("insert into PACS_Ctrl_Def (PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2, IPAddr3, IPAddr4) values ('PAC2', 9, 5, '127.0.0.3', '', '', '')")
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%R', 'North', 'NAXE1', 'FLOW1', 104, '300022 F', 'R')")
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%Q', 'North', 'NAXE1', 'NAXE1_RUN', 19, '000012', 'W')")
            Dim f = h.Form
            f.cboPACCtrl.Text = "PAC2"
            Assert.Equal("9", f.txtNodeNumber.Text)
            Assert.Empty(f.lvwRTags.Items)
            f.cboPACCtrl.Text = "PAC1"
            Assert.Equal("3", f.txtNodeNumber.Text)
            Assert.Equal({"North|NAXE1|NAXE1_RUN|00019|000012|W"}, h.Rows(f.lvwQTags))
            Assert.Equal({"North|NAXE1|FLOW1|00104|300022 F|R"}, h.Rows(f.lvwRTags))

            f.btnGetData.PerformClick()
            Drop(h, f.lvwRTags, "3", "LEVEL1")
            Drop(h, f.lvwQTags, "0", "PUMP1_START")
            Assert.Equal("00106", f.lvwRTags.Items(1).SubItems(3).Text)
            Assert.Equal("00018", f.lvwQTags.Items(1).SubItems(3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Build_WritesDeviceRowsAndTheVariableImportFile()
        Using h = Opened()
            Dim f = h.Form
            Drop(h, f.lvwQTags, "0", "NAXE1_RUN")
            Drop(h, f.lvwQTags, "1", "PUMP1_OK")
            Drop(h, f.lvwRTags, "4", "NAXE1_TEMP")
            Drop(h, f.lvwRTags, "3", "LEVEL1")
            f.btnSave.PerformClick()
            ' A device of another PACS controller whose name starts the same is left alone.
            h.Query("MTL_North_Project", "insert into RemoteDeviceMapping (PLC, RmtDeviceName, Point_ID) values ('NAXE2', 'AutoPAC_PAC10_2', 'PRESS2')")
            For run As Integer = 1 To 2
                Dim msg = FormHarness.Answering(Sub() f.btnBuild.PerformClick()).Single
                Assert.StartsWith("Created 4 Remote Modbus values for 2 device(s)." & vbCr & vbCr & "Variable import data written to ", msg)
                Dim csv = IO.File.ReadAllLines(msg.Substring(msg.IndexOf(" written to ") + 12).Replace("\", "/"))
                Assert.Equal({"Name,DataType,IOAddress", "PUMP1_OK,BOOL,%Q10", "NAXE1_RUN,BOOL,%Q19", "LEVEL1,UINT,%R104", "NAXE1_TEMP,REAL,%R199"}, csv)
            Next
            Assert.Equal({"NAXE1|AutoPAC_PAC1_1|133|3|2130706433|502|255|15|1|100007|10|7|1|PUMP1_OK|0|0|0|0|Y",
                          "NAXE1|AutoPAC_PAC1_1|133|3|2130706433|502|255|1|0|12|19|7|1|NAXE1_RUN|0|0|0|0|Y",
                          "NAXE1|AutoPAC_PAC1_2|133|4|2130706434|502|255|1|0|12|19|7|1|NAXE1_RUN|0|0|0|0|N",
                          "NAXE1|AutoPAC_PAC1_1|133|3|2130706433|502|255|16|3|300021|400104|7|2|LEVEL1|0|0|0|0|Y",
                          "NAXE1|AutoPAC_PAC1_1|133|3|2130706433|502|255|67|4|400130|400199|7|2|NAXE1_TEMP|0|0|0|0|Y",
                          "NAXE1|AutoPAC_PAC1_1|133|3|2130706433|502|255|16|3|300002|400100|5|1|NAXE1_CLK|0|0|0|0|Y",
                          "NAXE1|AutoPAC_PAC1_2|133|4|2130706434|502|255|16|3|300002|400101|5|1|NAXE1_CLK|0|0|0|0|N"},
                         h.Query("MTL_North_Project", "select * from RemoteDeviceMapping where RmtDeviceName like '%1' or Point_ID in ('NAXE1_RUN', 'NAXE1_CLK')").ToArray)
            Assert.Equal(11, h.Query("MTL_North_Project", "select * from RemoteDeviceMapping").Count)
            Assert.Equal({"AutoPAC_PAC10_2"}, h.Query("MTL_North_Project", "select RmtDeviceName from RemoteDeviceMapping where PLC = 'NAXE2'").ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub Closing_StoresTheSelectionsThatTheNextStartSelectsAgain()
        Using h = Opened("insert into PACS_Ctrl_Def (PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2, IPAddr3, IPAddr4) values ('PAC2', 9, 5, '127.0.0.3', '', '', '')")
            h.Form.cboProjects.Text = "South"
            h.Form.cboControllers.Text = "SAXE2"
            h.Form.cboPACCtrl.Text = "PAC2"
            h.Form.Close()
            h.Reopen()
            Assert.Equal({"South", "SAXE2", "PAC2"}, {h.Form.cboProjects.Text, h.Form.cboControllers.Text, h.Form.cboPACCtrl.Text})
        End Using
    End Sub

End Class
