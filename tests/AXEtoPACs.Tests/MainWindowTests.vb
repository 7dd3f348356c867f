''' <summary>
''' Drives frmMain through FormHarness against fresh sample databases. It checks choosing projects
''' and controllers, listing tags by type and filter, column sorting, and adding, checking, editing
''' and deleting PACS controllers in the frmPACSinfo dialog. Most tests first seed rows into
''' MTL_OCPCCMSTR with Query, then call Reopen so the form loads them as it does at start. User
''' actions run inside FormHarness.Answering, which answers each modal dialog in the order it opens
''' and returns the message box texts, so the answer actions must be listed in that same order.
''' Results are checked on the form's controls and by querying the database directly.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Seed rows for PACS_Ctrl_Def that differ only in name: node 3, scan rate 5 and a loopback
    ''' first IP with the other three empty. The edit test expects exactly these values back in the
    ''' dialog.
    ''' </summary>
    Private Const NewPac1 As String = "insert into PACS_Ctrl_Def (PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2, IPAddr3, IPAddr4) values ('PAC1', 3, 5, '127.0.0.1', '', '', '')"
    Private Const NewPac2 As String = "insert into PACS_Ctrl_Def (PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2, IPAddr3, IPAddr4) values ('PAC2', 3, 5, '127.0.0.1', '', '', '')"

    ''' <summary>
    ''' Checks a tag-type choice, sets the filter ("*" by default lists every tag), clicks Get Data
    ''' and returns the first column of each listed row. Because the click runs inside Answering
    ''' with no answers, an unexpected dialog is pressed OK rather than blocking the test, and its
    ''' text makes Assert.Empty fail.
    ''' </summary>
    Private Shared Function GetData(ByVal h As FormHarness, ByVal choice As RadioButton, Optional ByVal filter As String = "*") As String()
        choice.Checked = True
        h.Form.txtFilter.Text = filter
        Assert.Empty(FormHarness.Answering(Sub() h.Form.btnGetData.PerformClick()))
        Return h.Form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    <Fact>
    Public Sub ChoosingProjectAndController_ListsControllersAndReadsReservedArea()
        Using h As New FormHarness
            h.Query("MTL_OCPCCMSTR", NewPac1)
            ' The association row gives SAXE2 its ranges: StartDI and EndDI (10, 20) are expected
            ' in the %Q boxes and StartAI and EndAI (100, 200) in the %R boxes.
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Assoc_AXEs (PACSName, AssocProj, AssocAXE, StartAI, EndAI, StartDI, EndDI) values ('PAC1', 'South', 'SAXE2', 100, 200, 10, 20)")
            h.Reopen()
            Dim f = h.Form
            ' Setting the project combo's Text is expected to refill the controller list with that
            ' project's AXEs and select the first one. SAXE1 has no association row, so all four
            ' range boxes stay empty.
            f.cboProjects.Text = "South"
            Assert.Equal({"SAXE1", "SAXE2"}, f.cboControllers.Items.Cast(Of String).ToArray)
            Assert.Equal("SAXE1", f.cboControllers.Text)
            Assert.Equal({"", "", "", ""}, {f.txtPCQStart.Text, f.txtPCQEnd.Text, f.txtPCRStart.Text, f.txtPCREnd.Text})

            f.cboControllers.Text = "SAXE2"
            Assert.Equal({"10", "20", "100", "200"}, {f.txtPCQStart.Text, f.txtPCQEnd.Text, f.txtPCRStart.Text, f.txtPCREnd.Text})
            ' Save is expected to stay disabled right after a controller's stored ranges are
            ' loaded.
            Assert.False(f.btnSaveAXE.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub GetData_ListsTheControllersTagsOnAFreshDatabase()
        Using h As New FormHarness
            Dim f = h.Form
            GetData(h, f.rdbAllTags)
            ' Rows joins each row's subitems with "|": tag name, register address, then type. The
            ' addresses ending in " F" are the Remote Fl. Pt. rows.
            Assert.Equal({"FLOW1|300022 F|Remote Fl. Pt.", "LEVEL1|300021|Analog Input", "NAXE1_RUN|000012|Digital Output",
                          "NAXE1_TEMP|400130 F|Remote Fl. Pt.", "PUMP1_OK|100007|Digital Input", "PUMP1_START|000013|Digital Output",
                          "SETPOINT1|400123|Analog Output", "SETPOINT1_RE|400124|Analog Output", "TOTAL_CTR|400125|Analog Output",
                          "VALVE1_OPEN|100008|Digital Input"}, h.Rows(f.ListView1))

            f.txtFilter.Text = "p*"
            ' Enter in the filter box is raised through OnKeyDown and must list tags as Get Data
            ' does. The lowercase "p*" keeps both PUMP1 tags, so the filter match ignores case.
            Assert.Empty(FormHarness.Answering(Sub() FormHarness.Raise(f.txtFilter, "OnKeyDown", New KeyEventArgs(Keys.Enter))))
            Assert.Equal({"PUMP1_OK", "PUMP1_START"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub GetData_EachTagTypeChoice()
        Using h As New FormHarness
            Dim f = h.Form
            ' Each call checks another choice and runs Get Data again on the same form. The IO set
            ' here is the AI set plus the DI set, while AO, DO and control tags come back as
            ' separate sets.
            Assert.Equal({"LEVEL1", "PUMP1_OK", "VALVE1_OPEN"}, GetData(h, f.rdbIOTags))
            Assert.Equal({"LEVEL1"}, GetData(h, f.rdbAITags))
            Assert.Equal({"SETPOINT1", "SETPOINT1_RE", "TOTAL_CTR"}, GetData(h, f.rdbAOTags))
            Assert.Equal({"PUMP1_OK", "VALVE1_OPEN"}, GetData(h, f.rdbDITags))
            Assert.Equal({"NAXE1_RUN", "PUMP1_START"}, GetData(h, f.rdbDOTags))
            Assert.Equal({"NAXE1_RUN", "NAXE1_TEMP"}, GetData(h, f.rdbCtrlTags))
            ' The modifier combo shows only while Select Tags is checked.
            Assert.False(f.cboTagMods.Visible)
            f.rdbSelectTags.Checked = True
            Assert.True(f.cboTagMods.Visible)
            ' With the combo's starting text the selection is SETPOINT1_RE. After setting it to
            ' CTR the selection is TOTAL_CTR, so each result ends with the chosen modifier.
            Assert.Equal({"SETPOINT1_RE"}, GetData(h, f.rdbSelectTags))
            f.cboTagMods.Text = "CTR"
            Assert.Equal({"TOTAL_CTR"}, GetData(h, f.rdbSelectTags))
            ' The filter combines with the type choice: All Tags with "SET*" keeps only the two
            ' SETPOINT names.
            Assert.Equal({"SETPOINT1", "SETPOINT1_RE"}, GetData(h, f.rdbAllTags, "SET*"))
        End Using
    End Sub

    <Fact>
    Public Sub GetData_LeavesOutTagsAssignedOnTheCurrentPacsController()
        Using h As New FormHarness
            h.Query("MTL_OCPCCMSTR", NewPac1)
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%Q', 'North', 'NAXE1', 'PUMP1_START', 20, '000013', 'W')")
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%R', 'North', 'NAXE1', 'LEVEL1', 104, '300021', 'R')")
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%R', 'North', 'NAXE2', 'FLOW1', 105, '300022 F', 'R')")
            h.Reopen()
            ' Compared with the full list of ten, LEVEL1 and PUMP1_START (from NAXE1) and FLOW1
            ' (from NAXE2) are missing. So tags assigned anywhere on the current PACS controller
            ' are left out, not only those of the chosen AXE.
            Assert.Equal({"FLOW1", "NAXE1_RUN", "NAXE1_TEMP", "PUMP1_OK", "SETPOINT1", "SETPOINT1_RE", "TOTAL_CTR", "VALVE1_OPEN"}, GetData(h, h.Form.rdbAllTags))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnClick_SortsByColumnAndReversesOnSecondClick()
        Using h As New FormHarness
            Dim f = h.Form
            GetData(h, f.rdbIOTags)
            ' Column 1 holds the register address. Ascending text order puts 100007 and 100008
            ' before 300021, and a second click on the same column reverses that order.
            FormHarness.Raise(f.ListView1, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal({"PUMP1_OK", "VALVE1_OPEN", "LEVEL1"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray)
            FormHarness.Raise(f.ListView1, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal({"LEVEL1", "VALVE1_OPEN", "PUMP1_OK"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray)

            For Each tag As String In {"B", "C", "A"}
                ' Rows go straight into lvwRTags with tag names in subitem 2 out of order, so
                ' sorting on column 2 tests that list's own column sort.
                f.lvwRTags.Items.Add("North").SubItems.AddRange({"NAXE1", tag, "00104", "300021", "R"})
            Next
            FormHarness.Raise(f.lvwRTags, "OnColumnClick", New ColumnClickEventArgs(2))
            Assert.Equal({"A", "B", "C"}, f.lvwRTags.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a dialog answer that types the values into frmPACSinfo and clicks Apply. The name is
    ''' typed only while txtName is enabled, because editing an existing controller locks it. Edit
    ''' callers therefore pass "" for the name.
    ''' </summary>
    Private Shared Function Fill(ByVal name As String, ByVal node As String, ByVal scan As String, ByVal ip1 As String, ByVal ip2 As String) As Action(Of Form)
        Return Sub(d)
                   Dim dlg = CType(d, frmPACSinfo)
                   If dlg.txtName.Enabled Then dlg.txtName.Text = name
                   dlg.txtNode.Text = node
                   dlg.txtScanRate.Text = scan
                   dlg.txtIP1.Text = ip1
                   dlg.txtIP2.Text = ip2
                   dlg.btnApply.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub NewController_OpensWithDefaultsAddsTheRowAndSelectsIt()
        Using h As New FormHarness
            Dim f = h.Form
            Dim shown As String = ""
            ' The one answer records the defaults the new-controller dialog opens with before
            ' filling it: node 1, scan rate 5 and no Delete button.
            FormHarness.Answering(Sub() f.btnNewCtrl.PerformClick(),
                                  Sub(d)
                                      Dim dlg = CType(d, frmPACSinfo)
                                      shown = dlg.txtNode.Text & "," & dlg.txtScanRate.Text & "," & dlg.btnDelete.Visible
                                      Fill("PAC1", "4", "10", "127.0.0.1", "")(d)
                                  End Sub)
            Assert.Equal("1,5,False", shown)
            ' Apply writes the row straight away. IPAddr2 is stored empty, which gives the
            ' trailing "|".
            Assert.Equal({"PAC1|4|10|127.0.0.1|"}, h.Query("MTL_OCPCCMSTR", "select PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2 from PACS_Ctrl_Def").ToArray)
            Assert.Equal("PAC1", f.cboPACCtrl.Text)
            Assert.Equal("4", f.txtNodeNumber.Text)

            ' The duplicate check ignores case: "pac1" is refused because PAC1 exists. The error
            ' box that follows gets the default OK, and its text is the only one returned.
            Dim msgs = FormHarness.Answering(Sub() f.btnNewCtrl.PerformClick(), Fill("pac1", "5", "5", "127.0.0.2", ""))
            Assert.Equal({"PACS Controller name already exists." & vbCr & vbCr & "Use edit to change this value."}, msgs)
            FormHarness.Answering(Sub() f.btnNewCtrl.PerformClick(), Sub(d) CType(d, frmPACSinfo).btnCancel.PerformClick())
            ' Cancel writes nothing, so only PAC1's row remains.
            Assert.Single(h.Query("MTL_OCPCCMSTR", "select * from PACS_Ctrl_Def"))
        End Using
    End Sub

    <Fact>
    Public Sub PacsInfoApply_RefusesEachBadFieldWithItsMessageAndFocus()
        Using h As New FormHarness
            Dim focus As New List(Of String)
            ' Each case breaks one field while the others stay valid: a blank name, a name with a
            ' space, a non-numeric node, node 255, a non-numeric scan rate, scan rate 32768, a
            ' missing first IP, an octet of 256, and a second IP with three parts.
            Dim cases = {({"", "1", "5", "127.0.0.1", ""}), ({"PA C", "1", "5", "127.0.0.1", ""}), ({"PAC1", "x", "5", "127.0.0.1", ""}),
                         ({"PAC1", "255", "5", "127.0.0.1", ""}), ({"PAC1", "1", "x", "127.0.0.1", ""}), ({"PAC1", "1", "32768", "127.0.0.1", ""}),
                         ({"PAC1", "1", "5", "", ""}), ({"PAC1", "1", "5", "127.0.0.256", ""}), ({"PAC1", "1", "5", "127.0.0.1", "127.0.1"})}
            ' All nine cases run in one dialog. After each refused Apply the same form is filled
            ' again, and ActiveControl shows where focus went. Each error box gets the default OK
            ' before the next case runs.
            Dim msgs = FormHarness.Answering(Sub() h.Form.btnNewCtrl.PerformClick(),
                                             Sub(d)
                                                 For Each c In cases
                                                     Fill(c(0), c(1), c(2), c(3), c(4))(d)
                                                     focus.Add(d.ActiveControl.Name)
                                                 Next
                                                 CType(d, frmPACSinfo).btnCancel.PerformClick()
                                             End Sub)
            Dim ipMsg = "The Remote IP Address must be in the form xxx.xxx.xxx.xxx" & vbCr & "where each value for xxx must be between 0 and 255."
            Assert.Equal({"PACs controller name cannot be blank." & vbCr & vbCr & "Click 'Cancel' to exit with no changes.", "PACs controller name cannot contain spaces.",
                          "Node number must be numeric.", "Node number must be greater than 0 and less than 255.", "Scan rate must be numeric.",
                          "Scan rate must be greater than 0 and less than 32768.", "You must enter one IP address.", ipMsg, ipMsg}, msgs)
            ' The expected focus for each case, in the same order as the messages. The IP errors
            ' focus whichever IP box held the bad value.
            Assert.Equal({"txtName", "txtName", "txtNode", "txtNode", "txtNode", "txtNode", "txtIP1", "txtIP1", "txtIP2"}, focus)
            ' No refused attempt, and not the final Cancel, wrote a row.
            Assert.Empty(h.Query("MTL_OCPCCMSTR", "select * from PACS_Ctrl_Def"))
        End Using
    End Sub

    <Fact>
    Public Sub EditController_FillsTheDialogLocksTheNameAndUpdatesTheRow()
        Using h As New FormHarness
            h.Query("MTL_OCPCCMSTR", NewPac1)
            h.Reopen()
            Dim shown As String = ""
            ' Edit opens the dialog on the current controller with its stored values. The name is
            ' shown but disabled and Delete is visible, so Fill's empty name is never typed.
            FormHarness.Answering(Sub() h.Form.btnEditCtrl.PerformClick(),
                                  Sub(d)
                                      Dim dlg = CType(d, frmPACSinfo)
                                      shown = String.Join(",", dlg.txtName.Text, dlg.txtName.Enabled, dlg.txtNode.Text, dlg.txtScanRate.Text, dlg.txtIP1.Text, dlg.btnDelete.Visible)
                                      Fill("", "7", "9", "127.0.0.1", "127.0.0.2")(d)
                                  End Sub)
            Assert.Equal("PAC1,False,3,5,127.0.0.1,True", shown)
            Assert.Equal({"PAC1|7|9|127.0.0.1|127.0.0.2"}, h.Query("MTL_OCPCCMSTR", "select PACSName, NodeNumber, ScanRate, IPAddr1, IPAddr2 from PACS_Ctrl_Def").ToArray)
            ' Once the dialog closes, the main form's node box is expected to show the edited
            ' node.
            Assert.Equal("7", h.Form.txtNodeNumber.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DeleteController_AsksThenRemovesItsRowsAndSelectsTheNext()
        Using h As New FormHarness
            h.Query("MTL_OCPCCMSTR", NewPac1)
            h.Query("MTL_OCPCCMSTR", NewPac2)
            h.Query("MTL_OCPCCMSTR", "insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag) values ('PAC1', '%R', 'North', 'NAXE1', 'LEVEL1', 104, '300021', 'R')")
            h.Reopen()
            Dim f = h.Form
            Dim delete As Action(Of Form) = Sub(d) CType(d, frmPACSinfo).btnDelete.PerformClick()
            ' Delete in the dialog opens a confirmation box, answered by the second action. No
            ' keeps both controllers, and PAC1's one assigned tag stays in lvwRTags.
            Dim msgs = FormHarness.Answering(Sub() f.btnEditCtrl.PerformClick(), delete, FormHarness.Press(DialogResult.No))
            Assert.Equal({"Are you sure you want to delete PAC1?"}, msgs)
            Assert.Equal(2, h.Query("MTL_OCPCCMSTR", "select * from PACS_Ctrl_Def").Count)
            Assert.Equal(1, f.lvwRTags.Items.Count)

            ' Yes removes PAC1's definition and its PACS_Data rows, and the combo moves to PAC2.
            FormHarness.Answering(Sub() f.btnEditCtrl.PerformClick(), delete, FormHarness.Press(DialogResult.Yes))
            Assert.Equal({"PAC2"}, h.Query("MTL_OCPCCMSTR", "select PACSName from PACS_Ctrl_Def").ToArray)
            Assert.Empty(h.Query("MTL_OCPCCMSTR", "select * from PACS_Data"))
            Assert.Equal("PAC2", f.cboPACCtrl.Text)
            Assert.True(f.cboPACCtrl.Enabled)

            ' Deleting the last controller empties the table and disables the controller combo.
            FormHarness.Answering(Sub() f.btnEditCtrl.PerformClick(), delete, FormHarness.Press(DialogResult.Yes))
            Assert.Empty(h.Query("MTL_OCPCCMSTR", "select * from PACS_Ctrl_Def"))
            Assert.False(f.cboPACCtrl.Enabled)
        End Using
    End Sub

End Class
