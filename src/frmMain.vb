' Maps tags from a project's source controller, chosen in cboControllers, onto the %Q and %R
' address space of a target controller chosen in cboPACCtrl, and turns that mapping into Modbus
' remote-device records and a variable import file. Load applies command-line connection
' overrides, makes sure the three master tables exist, fills the project, source and target lists,
' and restores the last choices from the registry. The user queries tags into ListView1 and drags
' them into lvwQTags or lvwRTags. Each dragged tag gets a free address from the PACSQUsed or
' PACSRused flags, inside the reserved range saved for the project and controller pair. btnSave
' writes both lists to PACS_Data, and btnBuild turns PACS_Data into RemoteDeviceMapping rows in
' each project database plus a CSV file. PACSQArray and PACSRArray must be rebuilt after every
' change to the lists, so that mapped tags are hidden from queries and cannot be mapped twice.
Option Explicit On
Imports Microsoft.Win32

Public Class frmMain

    ''' <summary>
    ''' One target controller definition as read from a PACS_Ctrl_Def row. btnBuild_Click makes one
    ''' remote device per non-empty IP string, numbering the slots 1 to 4 from IP1 to IP4. Slot n
    ''' gets node NodeNo plus n minus 1, and only the IP1 slot is written as active.
    ''' </summary>
    Public Structure PACSc
        Dim Name As String
        Dim NodeNo As Integer
        Dim ScanRate As Integer
        Dim IP1 As String
        Dim IP2 As String
        Dim IP3 As String
        Dim IP4 As String
    End Structure

    ''' <summary>
    ''' Stays False until the project list has been filled. The project selection handler therefore
    ''' ignores the selection changes raised while frmMain_Load is still adding items.
    ''' </summary>
    Dim bolLoadDone As Boolean
    ''' <summary>
    ''' Shared SQL_IF_MOST for the master database. btnGetData_Click and the project handler run
    ''' their queries on it directly, while most other methods build their own instance from it with
    ''' New SQL_IF_MOST(myMstrDBConn).
    ''' </summary>
    Dim myMstrDBConn As SQL_IF_MOST
    ''' <summary>
    ''' Folder where btnBuild_Click writes the variable import file. It is taken from the machine
    ''' registry or, when that gives nothing, from the application startup path.
    ''' </summary>
    Dim TempFolder As String
    ''' <summary>
    ''' Target definitions loaded by FCN_GetPACCtrls. Element 0 is an empty placeholder left by
    ''' ReDim myPACs(0), so real entries start at 1 and cboPACCtrl item i matches myPACs(i + 1).
    ''' </summary>
    Dim myPACs() As PACSc
    ''' <summary>
    ''' One flag per %Q address, indexed directly by the address from 0 through PACS_Res_MaxVal
    ''' inclusive. True means the address is taken in lvwQTags. The drop handler allocates only
    ''' where the flag is False, and the Delete key clears it again.
    ''' </summary>
    Dim PACSQUsed(PACS_Res_MaxVal) As Boolean
    ''' <summary>
    ''' Sorted keys of the lvwQTags rows in the form project_controller_tag, rebuilt by
    ''' FCN_MakeSortedArray. The tag query and the %Q drop use them to skip tags that are already
    ''' mapped.
    ''' </summary>
    Dim PACSQArray() As String
    ''' <summary>
    ''' Same scheme as PACSQUsed, for %R addresses. A float occupies two flags: its own address and
    ''' the one above it.
    ''' </summary>
    Dim PACSRused(PACS_Res_MaxVal) As Boolean
    ''' <summary>
    ''' Sorted project_controller_tag keys of the lvwRTags rows, kept in step with that list by
    ''' FCN_MakeSortedArray.
    ''' </summary>
    Dim PACSRArray() As String
    ''' <summary>
    ''' Last sorted column per list: slot 0 for ListView1, 1 for lvwQTags, 2 for lvwRTags. -1 means
    ''' no column yet, so the first click on any column always sorts ascending.
    ''' </summary>
    Dim ListView1SortColumn As Integer() = {-1, -1, -1, -1}

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Startup sequence. A missing folder, a failed master query, failed table creation or an
    ''' unreadable project list is logged and then ends the process with End, so the form never
    ''' opens half loaded.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bolLoadDone = False
        LogError("Starting 8000 to PACSystem application.", EventLogEntryType.Information, "8000_to_PACSystems", False)
        Dim inCmds() As String
        ' Command-line items are name=value pairs separated by commas, for example
        ' server=SQL1,username=u. Only password, username and server are acted on; any other name
        ' is passed over.
        ParseCommandLine(inCmds, ","c)
        Dim lngIndex As Integer
        Dim tStr() As String
        Dim strParam As String

        ' Without arguments, the SQL_IF_MOST defaults stay as they already are.
        If Not inCmds Is Nothing Then
            For Each itm As String In inCmds
                tStr = itm.Split(New Char() {"="c})
                ' Names are matched without regard to case and values are trimmed. These set
                ' static defaults on SQL_IF_MOST, and this happens before any SQL_IF_MOST instance
                ' is created further down.
                strParam = tStr(0).ToLower
                Select Case strParam
                    Case "password"
                        SQL_IF_MOST.default_Password = tStr(1).Trim
                    Case "username"
                        SQL_IF_MOST.default_Username = tStr(1).Trim
                    Case "server"
                        SQL_IF_MOST.default_Server = tStr(1).Trim
                End Select
            Next
        End If

        ' The tooltips show the same minimum and maximum that the Validating handler enforces on
        ' all four range boxes.
        ToolTip1.SetToolTip(txtPCRStart, "Valid entries are " & PACS_Res_MinVal.ToString & " to " & PACS_Res_MaxVal.ToString)
        ToolTip1.SetToolTip(txtPCQStart, "Valid entries are " & PACS_Res_MinVal.ToString & " to " & PACS_Res_MaxVal.ToString)
        ToolTip1.SetToolTip(txtPCREnd, "Value must be greater than start value")
        ToolTip1.SetToolTip(txtPCQEnd, "Value must be greater than start value")

        ' All-tags mode is the default. cboTagMods is shown only in select-tags mode, where its
        ' text becomes the required tag suffix in the query; _RE starts as the chosen suffix.
        rdbAllTags.Checked = True
        txtNodeNumber.Text = ""
        cboTagMods.Visible = False
        cboTagMods.Items.Add("_RE")
        cboTagMods.Items.Add("OK")
        cboTagMods.Items.Add("OVR")
        cboTagMods.Items.Add("CNT")
        cboTagMods.Items.Add("LGX")
        cboTagMods.Items.Add("FRQ")
        cboTagMods.Items.Add("CTR")

        cboTagMods.Text = "_RE"

        Dim rStr As String
        Try
            ' OpenSubKey returns Nothing for a missing key, so the call on it raises. The Catch
            ' turns that into an empty string, and the startup path is used instead.
            rStr = Registry.LocalMachine.OpenSubKey("Software\CalroTix\OCPCC Workbench\FileLocations", False).GetValue(regTempLoc, "").ToString
        Catch ex As Exception
            rStr = ""
        End Try

        If rStr = "" Then rStr = Application.StartupPath
        ' If neither folder exists the program ends, because the build step has nowhere to write
        ' its import file.
        If Not System.IO.Directory.Exists(rStr) Then
            LogError("Could not find default Temp folder or startup path." & vbCr & "Program exiting.", EventLogEntryType.Error, "", True)
            End
        End If
        TempFolder = rStr

        ' Setup controls.
        Dim lvwWidth As Integer
        ' Column widths are fractions of the control width. ListView1 uses a half, a sixth and a
        ' third, which add up to the full width.
        lvwWidth = ListView1.Width
        ListView1.View = View.Details
        ListView1.Columns.Clear()
        ListView1.Columns.Add("Tagname", CInt(lvwWidth / 2), HorizontalAlignment.Left)
        ListView1.Columns.Add("Address", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        ListView1.Columns.Add("Type", CInt(lvwWidth / 3), HorizontalAlignment.Left)

        ' lvwQTags and lvwRTags share one column layout: project, source controller, tag, target
        ' address, source address and R/W flag. btnSave_Click, the drop handlers, the Delete
        ' handler and FCN_MakeSortedArray all rely on these positions 0 to 5.
        lvwWidth = lvwQTags.Width
        lvwQTags.View = View.Details
        lvwQTags.Columns.Clear()
        lvwQTags.Columns.Add("Project", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwQTags.Columns.Add("Controller", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwQTags.Columns.Add("Tagname", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwQTags.Columns.Add("%Q", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        lvwQTags.Columns.Add("Address", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        lvwQTags.Columns.Add("R/W", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        ' AllowDrop lets these two lists receive the drags that ListView1_MouseMove starts.
        lvwQTags.AllowDrop = True

        lvwWidth = lvwRTags.Width
        lvwRTags.View = View.Details
        lvwRTags.Columns.Clear()
        lvwRTags.Columns.Add("Project", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwRTags.Columns.Add("Controller", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwRTags.Columns.Add("Tagname", CInt(lvwWidth / 4), HorizontalAlignment.Left)
        lvwRTags.Columns.Add("%R", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        lvwRTags.Columns.Add("Address", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        lvwRTags.Columns.Add("R/W", CInt(lvwWidth / 6), HorizontalAlignment.Left)
        lvwRTags.AllowDrop = True

        ' The master connection targets the master database. The projects query lists only rows
        ' whose Active is Y, sorted by name.
        myMstrDBConn = New SQL_IF_MOST
        myMstrDBConn.Database = "MTL_OCPCCMSTR"

        Dim ErrMsg As String
        myMstrDBConn.SQLString = "Select * from projects where Active like 'Y' order by [name]"

        ' RunSQL reports failure through its return value and fills ErrMsg. On success the code
        ' reads RetData as the open reader for the query just run.
        If Not myMstrDBConn.RunSQL(ErrMsg) Then
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End
        End If

        Dim inOrdinal As Integer
        Try
            ' GetOrdinal raises if the result has no Name column, and that ends the program here.
            inOrdinal = myMstrDBConn.RetData.GetOrdinal("Name")
        Catch ex As Exception
            ErrMsg = "Error getting ordinal from Projects data.  Err: " & ex.Message & vbCr & "Program exiting."
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End
        End Try
        myMstrDBConn.SetDefaults()

        ' The tables are checked between running the projects query and reading its rows, using
        ' FCN_CreatePacTable's own SQL_IF_MOST instance. They must exist before FCN_GetPACCtrls
        ' reads PACS_Ctrl_Def further down.
        If Not FCN_CreatePacTable(ErrMsg) Then
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End
        End If
        cboProjects.Items.Clear()

        Try
            With myMstrDBConn
                Do While .RetData.Read()
                    cboProjects.Items.Add(.RetData.GetValue(inOrdinal).ToString)
                Loop
            End With
            ' The flag is set before selecting the first project, so that selection runs the
            ' controller query. Earlier selection events during the fill are ignored. With no
            ' active projects, Items(0) raises and the program shows the error and ends.
            bolLoadDone = True
            cboProjects.Text = CStr(cboProjects.Items(0))

        Catch ex As Exception
            ErrMsg = "Error reading project names.  Err: " & ex.Message & vbCr & "Program exiting."
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End
        End Try

        ' Targets are loaded only after the projects are filled. Selecting the first target calls
        ' FCN_GetAXEInfo, which reads the current project and source controller.
        FCN_GetPACCtrls()

        Try
            ' Restores the last target saved by frmMain_Closing, but only if it is still in the
            ' list. The comparison is exact, and setting Text to it loads that target's mapping.
            rStr = Registry.CurrentUser.OpenSubKey("Software\CalroTix\OCPCC Workbench\UserParameters", True).GetValue(regLastPACs, "").ToString
        Catch ex As Exception
            rStr = ""
        End Try

        If rStr <> "" Then
            For lngIndex = 0 To cboPACCtrl.Items.Count - 1
                If cboPACCtrl.Items(lngIndex).ToString = rStr Then
                    cboPACCtrl.Text = rStr
                    Exit For
                End If
            Next
        End If

        Try
            ' The saved value has the form project,controller, exactly as frmMain_Closing writes
            ' it.
            rStr = Registry.CurrentUser.OpenSubKey("Software\CalroTix\OCPCC Workbench\UserParameters", True).GetValue(regLastProjCtrl, "").ToString
        Catch ex As Exception
            rStr = ""
        End Try

        If rStr <> "" Then
            Dim inProj As String
            Dim inCtrl As String
            ' inProj gets the project part through FCN_Token, and inCtrl takes rStr as it stands
            ' after that call. Both must be non-empty for anything to be restored, e.g. P1,C2
            ' selects project P1 and then controller C2.
            inProj = FCN_Token(rStr, ",")
            inCtrl = rStr
            If Not inProj = "" And Not inCtrl = "" Then
                For lngIndex = 0 To cboProjects.Items.Count - 1
                    If cboProjects.Items(lngIndex).ToString = inProj Then
                        ' Setting the project runs its selection handler at once, which refills
                        ' cboControllers. The inner loop therefore searches the new project's
                        ' controllers.
                        cboProjects.Text = inProj
                        For intindex As Integer = 0 To cboControllers.Items.Count - 1
                            If cboControllers.Items(intindex).ToString = inCtrl Then
                                cboControllers.Text = inCtrl
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Refills cboControllers from the Controllers table of the selected project's own database,
    ''' whose name is built from the project name. A failed query, a missing Name column or a read
    ''' error is logged, and the list stays empty or partly filled.
    ''' </summary>
    Private Sub cboProjects_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboProjects.SelectedValueChanged
        If Not bolLoadDone Then Exit Sub

        If cboProjects.Text = "" Then Exit Sub
        ' For project P1 the query reads [MTL_P1_Project]..Controllers. FCN_SqlName doubles any ]
        ' in the name so that it stays inside the brackets.
        myMstrDBConn.SQLString = "Select * from [MTL_DummyProj_Project]..Controllers order by [Name]".Replace("DummyProj", FCN_SqlName(cboProjects.Text))

        cboControllers.Items.Clear()
        Dim inOrdinal As Integer
        Dim ErrMsg As String
        ' When the query fails, the error is logged and cboControllers stays empty, because it was
        ' cleared just above.
        If myMstrDBConn.RunSQL(ErrMsg) = False Then
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
        Else
            Try
                inOrdinal = myMstrDBConn.RetData.GetOrdinal("Name")
            Catch ex As Exception
                ErrMsg = "Error getting ordinal from Controllers data.  Err: " & ex.Message
                LogError(ErrMsg, EventLogEntryType.Error, "", True)
                Exit Sub
            End Try

            Try
                With myMstrDBConn
                    Do While .RetData.Read()
                        cboControllers.Items.Add(.RetData.GetValue(inOrdinal).ToString)
                    Loop
                    ' Selecting the first controller raises cboControllers_SelectedValueChanged,
                    ' which loads that pair's reserved ranges. With no controllers, Items(0)
                    ' raises; the Catch logs it and ListView1 keeps its old rows.
                    cboControllers.Text = CStr(cboControllers.Items(0))
                End With
                ' Clears tags that belong to the previous project, because the drop handlers label
                ' new rows with the current project and controller names.
                ListView1.Items.Clear()
            Catch ex As Exception
                ErrMsg = "Error reading controller names.  Err: " & ex.Message
                LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Close raises frmMain_Closing, which saves the selections, before End stops the process.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Close()
        End
    End Sub

    ''' <summary>
    ''' One handler sorts all three lists; the sender's Name picks the list and its slot in
    ''' ListView1SortColumn. Clicking the same column again flips the order, and a different column
    ''' starts ascending.
    ''' </summary>
    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick, lvwQTags.ColumnClick, lvwRTags.ColumnClick
        Dim inArray As ListView
        Dim inIndex As Integer
        Try
            ' sender.name is late bound. A sender without a Name member lands in the Catch and the
            ' click is ignored.
            Select Case sender.name
                Case ListView1.Name
                    inArray = ListView1
                    inIndex = 0
                Case lvwQTags.Name
                    inArray = lvwQTags
                    inIndex = 1
                Case lvwRTags.Name
                    inArray = lvwRTags
                    inIndex = 2
                Case Else
                    Exit Sub
            End Select
        Catch ex As Exception
            Exit Sub
        End Try

        ' Determine whether the column is the same as the last column clicked.
        If e.Column > inArray.Columns.Count - 1 Then
            Exit Sub
        ElseIf e.Column <> ListView1SortColumn(inIndex) Then
            ' Set the sort column to the new column.
            ListView1SortColumn(inIndex) = e.Column
            ' Set the sort order to ascending by default.
            inArray.Sorting = System.Windows.Forms.SortOrder.Ascending
        Else
            ' Determine what the last sort order was and change it.
            If inArray.Sorting = System.Windows.Forms.SortOrder.Ascending Then
                inArray.Sorting = System.Windows.Forms.SortOrder.Descending
            Else
                inArray.Sorting = System.Windows.Forms.SortOrder.Ascending
            End If
        End If
        ' Call the sort method to manually sort.
        inArray.Sort()
        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object setting the column and order to be sorted.
        inArray.ListViewItemSorter = New ListViewItemComparer(e.Column, inArray.Sorting)
    End Sub

    ''' <summary>
    ''' Loads the saved reserved ranges of the current target, project and controller into the four
    ''' range boxes. The boxes are passed ByRef as properties, so VB writes the results back after
    ''' ReadAXEInfo returns. That raises TextChanged, which enables btnSaveAXE, and only afterwards
    ''' does a found row disable it again. When no row exists the boxes are emptied and btnSaveAXE
    ''' stays enabled, so dragging stays blocked.
    ''' </summary>
    Function FCN_GetAXEInfo()

        If ReadAXEInfo(cboPACCtrl.Text, cboProjects.Text, cboControllers.Text, txtPCQStart.Text, txtPCQEnd.Text, txtPCRStart.Text, txtPCREnd.Text) Then btnSaveAXE.Enabled = False

    End Function
    ''' <summary>
    ''' Reads the PACS_Assoc_AXEs row for one target, project and source controller, and returns
    ''' True only if a row was read. The %Q range comes from StartDI and EndDI and the %R range from
    ''' StartAI and EndAI, matching what btnSaveAXE_Click inserts. Once the query has run, all four
    ''' outputs are cleared, so a missing row yields empty strings. Errors are logged and return
    ''' False.
    ''' </summary>
    Function ReadAXEInfo(ByVal PACSctrl As String, ByVal Project As String, ByVal AXEName As String, ByRef StartDI As String, ByRef EndDi As String, ByRef StartAI As String, ByRef EndAI As String) As Boolean
        Dim inARStart As Integer
        Dim inAREnd As Integer
        Dim inQRStart As Integer
        Dim inQREnd As Integer
        Dim myDBconn As SQL_IF_MOST
        Dim bolFound As Boolean
        Dim ErrMsg As String
        bolFound = False
        Try
            myDBconn = New SQL_IF_MOST(myMstrDBConn)
            myDBconn.Database = "MTL_OCPCCMSTR"

            ' Field01 is replaced by the target name, Field02 by the project and Field03 by the
            ' source controller, each with its quotes doubled.
            myDBconn.SQLString = "Select * from PACS_Assoc_AXEs where PACSName like 'Field01' and AssocProj like 'Field02' and AssocAXE like 'Field03'".Replace("Field01", FCN_SqlText(PACSctrl))
            myDBconn.SQLString = myDBconn.SQLString.Replace("Field02", FCN_SqlText(Project))
            myDBconn.SQLString = myDBconn.SQLString.Replace("Field03", FCN_SqlText(AXEName))

            ' A failed query is turned into an exception, so the single Catch below logs every
            ' kind of failure the same way.
            If Not myDBconn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)

            inARStart = myDBconn.RetData.GetOrdinal("StartAI")
            inAREnd = myDBconn.RetData.GetOrdinal("EndAI")
            inQRStart = myDBconn.RetData.GetOrdinal("StartDI")
            inQREnd = myDBconn.RetData.GetOrdinal("EndDI")

            EndAI = ""
            StartDI = ""
            EndDi = ""
            StartAI = ""
            ' Only the first matching row is read; Exit Do leaves any further rows unread.
            Do While myDBconn.RetData.Read()
                StartDI = myDBconn.RetData.GetValue(inQRStart).ToString
                EndDi = myDBconn.RetData.GetValue(inQREnd).ToString
                StartAI = myDBconn.RetData.GetValue(inARStart).ToString
                EndAI = myDBconn.RetData.GetValue(inAREnd).ToString
                bolFound = True
                Exit Do
            Loop
            Try
                myDBconn = Nothing
            Catch
            End Try
        Catch ex As Exception
            LogError(ex.Message, EventLogEntryType.Error, "", True)
        End Try
        Return bolFound
    End Function

    ''' <summary>
    ''' Fills ListView1 with the tags of the selected project and source controller that match the
    ''' filter and the chosen mode. Tags already mapped for this pair in either target list are left
    ''' out. Every mode reads the same four columns from the Datf_&lt;controller&gt; table of the
    ''' project database, and the modes differ only in the WHERE clause. Rows whose Point_ID is
    ''' Tag25 are always excluded.
    ''' </summary>
    Private Sub btnGetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetData.Click
        Dim sqlStr As String = ""
        Dim errStr As String
        Dim tagOrdinal As Integer
        Dim addrOrdinal As Integer
        Dim Datf_MOrdinal As Integer
        Dim DATFOrdinal As Integer
        Dim tagField As String
        Dim addrField As String
        Dim datfMField As String
        Dim strTagORName As String
        Dim strAddr As String
        Dim inItem As ListViewItem
        Dim inIndex As Integer
        Dim AddrType As Integer
        Dim strTest As String

        If rdbAllTags.Checked Then
            ' Build the SQL string and run the query to get all tags.
            sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            ' Project and controller names sit inside brackets, so they go through FCN_SqlName.
            ' The filter sits inside quotes, so it goes through FCN_SqlText.
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlName(cboControllers.Text))
            ' DummyDatf becomes a nested replace that turns each Datf code into the label shown in
            ' the Type column, e.g. N16 shows as Analog Input. The raw Datf is also selected, for
            ' the float test further down.
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            ' The filter uses * as its wildcard, which becomes the SQL %. An empty filter gives
            ' LIKE '', which matches only an empty Point_ID, so * is needed to list every tag.
            strTest = txtFilter.Text.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"

        ElseIf rdbIOTags.Checked Then
            ' Build the SQL string and run the query to get only IO tags.
            sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' and (Datf like 'N16' or Datf like 'DI') order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            ' IO mode keeps only rows whose Datf is N16 or DI.
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlName(cboControllers.Text))
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            strTest = txtFilter.Text.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"

        ElseIf rdbAITags.Checked Or rdbAOTags.Checked Then
            ' Build the SQL string and run the query to get only AI registers.
            If rdbAITags.Checked Then
                ' AI mode keeps N16 rows and AO mode keeps N17 rows; the rest of the string
                ' building is shared by both.
                sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' and Datf like 'N16' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            Else
                sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' and Datf like 'N17' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            End If
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlName(cboControllers.Text))
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            strTest = txtFilter.Text.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"

        ElseIf rdbDITags.Checked Or rdbDOTags.Checked Then
            ' Build the SQL string and run the query to get only IO tags.
            If rdbDITags.Checked Then
                ' DI mode keeps DI rows and DO mode keeps DO rows.
                sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' and Datf like 'DI' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            Else
                sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter' and Datf like 'DO' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            End If
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlName(cboControllers.Text))
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            strTest = txtFilter.Text.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"

        ElseIf rdbSelectTags.Checked Then
            ' Build the SQL string and run the query to get the selected tag types.
            sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyFilter%DummyMod' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            ' Select mode requires the tag to start with the filter and end with the suffix from
            ' cboTagMods, with anything in between.
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlName(cboControllers.Text))
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            strTest = txtFilter.Text.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            ' An underscore is a single-character wildcard in LIKE, so it is wrapped as [_] to
            ' match literally. The suffix _RE becomes [_]RE, and with filter AB* the pattern
            ' becomes AB%%[_]RE.
            strTest = cboTagMods.Text.Replace("_", "[_]")
            strTest = strTest.Replace("*", "%")
            sqlStr = sqlStr.Replace("DummyMod", strTest)
            sqlStr = sqlStr.Replace("**", "*")
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"

        ElseIf rdbCtrlTags.Checked Then
            ' Build the SQL string and run the query to get all of 1 controllers tags.
            sqlStr = "Select point_id, plc_addr, DummyDatf Datf_M, Datf from [MTL_DummyProj_Project]..[Datf_DummyCtrl] where Point_ID not like 'Tag25' and Point_ID like 'DummyCtrl_DummyFilter' order by Point_ID".Replace("DummyProj", FCN_SqlName(cboProjects.Text))
            ' The bracketed table name is replaced first, with the bracket-escaped controller
            ' name. The plain DummyCtrl replace that follows then reaches only the LIKE pattern,
            ' where the quote-escaped form belongs. In the reverse order the table name would get
            ' the wrong escaping.
            sqlStr = sqlStr.Replace("[Datf_DummyCtrl]", "[Datf_" & FCN_SqlName(cboControllers.Text) & "]")
            sqlStr = sqlStr.Replace("DummyCtrl", FCN_SqlText(cboControllers.Text))
            sqlStr = sqlStr.Replace("DummyDatf", "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(datf,'DI','Digital Input'),'DO','Digital Output'),'B3','Logic Coils'),'N16','Analog Input'),'N17','Analog Output'),'F27','Remote Fl. Pt.'),'N25','Remote Integer'),'B26','Remote Digital'),'F19','Int Fl. Pt. Math'),'N10','Faceplate Data'),'N11','PID Data'),'N18','Func Gen Data'),'N14','Int Integer Math'),'F10','Face Plate Data')")
            strTest = txtFilter.Text.Replace("*", "%")
            ' The pattern becomes controller_filter: controller C1 with filter AB* gives C1_AB%,
            ' where the underscore matches any single character.
            sqlStr = sqlStr.Replace("DummyFilter", FCN_SqlText(strTest))
            tagField = "Point_ID"
            addrField = "PLC_Addr"
            datfMField = "Datf_M"
        Else
            Exit Sub
        End If

        ' BeginUpdate defers redrawing while rows are added. Sorting is switched off so the rows
        ' are not reordered while the list fills.
        ListView1.BeginUpdate()
        ListView1.Sorting = SortOrder.None
        ListView1.Items.Clear()

        myMstrDBConn.SQLString = sqlStr
        If Not myMstrDBConn.RunSQL(errStr) Then
            LogError(errStr, EventLogEntryType.Error, "", True)
        Else
            Try
                Cursor = Cursors.WaitCursor
                ' Key prefix matching the project_controller_ part of the keys that
                ' FCN_MakeSortedArray builds from the target list rows.
                Dim inProjCtrl As String = cboProjects.Text & "_" & cboControllers.Text & "_"
                tagOrdinal = myMstrDBConn.RetData.GetOrdinal(tagField)
                addrOrdinal = myMstrDBConn.RetData.GetOrdinal(addrField)
                Datf_MOrdinal = myMstrDBConn.RetData.GetOrdinal(datfMField)
                DATFOrdinal = myMstrDBConn.RetData.GetOrdinal("Datf")
                Try
                    ' A bad row ends the fill. Rows read before it stay in the list, and the error
                    ' is logged.
                    Do While myMstrDBConn.RetData.Read()
                        strTagORName = myMstrDBConn.RetData.GetValue(tagOrdinal).ToString
                        strAddr = myMstrDBConn.RetData.GetValue(addrOrdinal).ToString
                        ' Addresses longer than six characters are cut to their first six and then
                        ' trimmed.
                        If Len(strAddr) > 6 Then
                            strAddr = strAddr.Substring(0, 6).Trim
                        End If
                        inIndex = -1
                        ' The leading digit of the six-digit address selects the register space:
                        ' 012345 gives 0, 100017 gives 1 and 400123 gives 4. A non-numeric address
                        ' raises, which stops the fill with a logged error.
                        AddrType = CType(strAddr, Integer) \ 100000
                        Select Case AddrType
                            ' Spaces 0 and 1 are looked up among the %Q mappings and spaces 3 and
                            ' 4 among the %R mappings. Any other space leaves inIndex at -1, so
                            ' such a tag is always listed.
                            Case (0), (1)
                                'Do binary stuff here.
                                inIndex = FCN_SearchStringArray(PACSQArray, inProjCtrl & strTagORName, 0, False)
                            Case (3), (4)
                                ' Do register stuff here.
                                inIndex = FCN_SearchStringArray(PACSRArray, inProjCtrl & strTagORName, 0, False)
                            Case Else
                        End Select

                        ' Only unmapped tags are listed. Short addresses are padded to six digits,
                        ' e.g. 123 becomes 000123, so the drag code can read the space from the
                        ' first six characters.
                        If inIndex = -1 Then
                            Do While Len(strAddr) < 6
                                strAddr = "0" & strAddr
                            Loop
                            ' Datf codes starting with F mark floats, and their address gets the
                            ' suffix F, as in 400123 F. The drop, delete, load and build code all
                            ' detect floats by this trailing F.
                            If myMstrDBConn.RetData.GetValue(DATFOrdinal).ToString.ToLower.StartsWith("f") Then strAddr = strAddr & " F"
                            inItem = ListView1.Items.Add(strTagORName)
                            inItem.SubItems.Add(strAddr)
                            inItem.SubItems.Add(myMstrDBConn.RetData.GetValue(Datf_MOrdinal).ToString)
                        End If
                    Loop
                Catch ex As Exception
                    Cursor = Cursors.Default
                    errStr = "Error tag names.  Err: " & ex.Message
                    LogError(errStr, EventLogEntryType.Error, "", True)
                End Try
            Catch ex As Exception
                Cursor = Cursors.Default
                errStr = "Error getting ordinals from database.  Err: " & ex.Message
                LogError(errStr, EventLogEntryType.Error, "", True)
            End Try
        End If
        ' EndUpdate runs on every path after BeginUpdate, so the list redraws even after an error.
        ListView1.EndUpdate()

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Changing the source controller reloads the reserved ranges saved for the new pair.
    ''' </summary>
    Private Sub cboControllers_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboControllers.SelectedValueChanged
        FCN_GetAXEInfo()

    End Sub

    Private Sub txtFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyDown
        ' Pressing Enter in the filter runs the same query as the button.
        If e.KeyCode = Keys.Enter Then btnGetData_Click(sender, Nothing)
    End Sub


    ''' <summary>
    ''' Every mode except select hides the suffix combo.
    ''' </summary>
    Private Sub rdbAllTags_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbAllTags.CheckedChanged, rdbAITags.CheckedChanged, rdbIOTags.CheckedChanged, rdbAOTags.CheckedChanged, rdbDITags.CheckedChanged, rdbDOTags.CheckedChanged, rdbCtrlTags.CheckedChanged
        cboTagMods.Visible = False
    End Sub
    Private Sub rdbSelectTags_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbSelectTags.CheckedChanged
        cboTagMods.Visible = True
    End Sub
    ''' <summary>
    ''' Reloads myPACs from PACS_Ctrl_Def, sorted by name, and refills cboPACCtrl. It then selects
    ''' the first entry, which loads that target's mapping. With no definitions, the combo and both
    ''' target lists stay disabled. A read error ends the program.
    ''' </summary>
    Private Function FCN_GetPACCtrls()
        Dim ip1Ordinal As Integer
        Dim ip2Ordinal As Integer
        Dim ip3Ordinal As Integer
        Dim ip4Ordinal As Integer
        Dim nameOrdinal As Integer
        Dim nodeOrdinal As Integer
        Dim rateOrdinal As Integer

        Dim myDBconn As New SQL_IF_MOST(myMstrDBConn)

        ' Element 0 stays empty, so the loop below appends from index 1, and btnEditCtrl stays off
        ' until a definition is found.
        ReDim myPACs(0)
        btnEditCtrl.Enabled = False
        txtNodeNumber.Text = ""

        Dim inIndex As Integer
        Dim ErrMsg As String
        Try
            myDBconn.Database = "MTL_OCPCCMSTR"
            myDBconn.SQLString = "Select * from PACS_Ctrl_Def order by PACSName"

            ' A failed query is turned into an exception, so it reaches the Catch that ends the
            ' program.
            If Not myDBconn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)

            nameOrdinal = myDBconn.RetData.GetOrdinal("PACSName")
            nodeOrdinal = myDBconn.RetData.GetOrdinal("NodeNumber")
            rateOrdinal = myDBconn.RetData.GetOrdinal("ScanRate")
            ip1Ordinal = myDBconn.RetData.GetOrdinal("IPAddr1")
            ip2Ordinal = myDBconn.RetData.GetOrdinal("IPAddr2")
            ip3Ordinal = myDBconn.RetData.GetOrdinal("IPAddr3")
            ip4Ordinal = myDBconn.RetData.GetOrdinal("IPAddr4")

            Do While myDBconn.RetData.Read()
                ' Each row grows the array by one, so after n rows the upper bound is n.
                inIndex = myPACs.GetUpperBound(0) + 1
                ReDim Preserve myPACs(inIndex)
                myPACs(inIndex).Name = CType(myDBconn.RetData.GetValue(nameOrdinal), String)
                myPACs(inIndex).NodeNo = CType(myDBconn.RetData.GetValue(nodeOrdinal), Integer)
                myPACs(inIndex).ScanRate = CType(myDBconn.RetData.GetValue(rateOrdinal), Integer)
                myPACs(inIndex).IP1 = CType(myDBconn.RetData.GetValue(ip1Ordinal), String)
                myPACs(inIndex).IP2 = CType(myDBconn.RetData.GetValue(ip2Ordinal), String)
                myPACs(inIndex).IP3 = CType(myDBconn.RetData.GetValue(ip3Ordinal), String)
                myPACs(inIndex).IP4 = CType(myDBconn.RetData.GetValue(ip4Ordinal), String)
            Loop

            cboPACCtrl.Items.Clear()
            cboPACCtrl.Enabled = False
            txtNodeNumber.Enabled = False

            ' The combo is empty at this point, so SelectedIndex is -1. This call only clears
            ' the tag lists and used flags and empties the search arrays, also when there is no
            ' controller. Setting SelectedIndex to 0 below loads the first controller.
            cboPACCtrl_SelectedIndexChanged(cboPACCtrl, Nothing)
            ' An upper bound above 0 means at least one real definition. Setting SelectedIndex to
            ' 0 raises the index-change handler, which loads that target's mapping.
            If myPACs.GetUpperBound(0) > 0 Then
                btnEditCtrl.Enabled = True
                For intindex As Integer = 1 To myPACs.GetUpperBound(0)

                    cboPACCtrl.Items.Add(myPACs(intindex).Name)

                Next
                cboPACCtrl.Enabled = True
                cboPACCtrl.SelectedIndex = 0


            End If
            ' The target lists are usable only when a target is available.
            lvwQTags.Enabled = cboPACCtrl.Enabled
            lvwRTags.Enabled = cboPACCtrl.Enabled

            Try
                myDBconn = Nothing
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ErrMsg = "Error reading PACS controllers from Database.  Err: " & ex.Message
            LogError(ErrMsg, EventLogEntryType.Error, "", True)
            End
        End Try

    End Function

    ''' <summary>
    ''' Ensures that PACS_Ctrl_Def, PACS_Assoc_AXEs and PACS_Data exist, creating any that is
    ''' missing. It also adds a ScanRate column to an older PACS_Ctrl_Def that lacks one. Returns
    ''' True with inErr empty on success. A failing step raises into the Catch, which sets inErr and
    ''' leaves the result False.
    ''' </summary>
    Private Function FCN_CreatePacTable(ByRef inErr As String) As Boolean
        Dim strErr As String
        Dim bolPACTableExists As Boolean
        Dim myDBConn As SQL_IF_MOST
        Try
            myDBConn = New SQL_IF_MOST(myMstrDBConn)

            ' A user table of that name exists when sysobjects returns any row with xtype u; only
            ' the first row is read.
            myDBConn.SQLString = "Select * from sysobjects where name like 'PACS_Ctrl_Def' and xtype like 'u'"

            If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            bolPACTableExists = False
            Do While myDBConn.RetData.Read()
                bolPACTableExists = True
                Exit Do
            Loop

            If bolPACTableExists = False Then
                ' The IF NOT EXISTS guard repeats the check inside SQL, so the create is skipped
                ' if the table exists by the time the statement runs.
                myDBConn.SQLString = "IF NOT EXISTS (SELECT name FROM sysobjects WHERE name = 'PACS_Ctrl_Def' AND type = 'U') Begin Create Table PACS_Ctrl_Def ( DFID Int IDENTITY, PACSName Nvarchar(50),  NodeNumber Int, ScanRate Int, IPAddr1 Nvarchar(15),  IPAddr2 Nvarchar(15),  IPAddr3 Nvarchar(15),  IPAddr4 Nvarchar(15) ) End"

                If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            Else
                ' Check for the ScanRate field in the data definition table
                myDBConn.SQLString = "Select * from PACS_Ctrl_Def"
                If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
                ' GetOrdinal raises when ScanRate is missing. The Catch then adds the column, and
                ' WITH VALUES fills the default 5 into the existing rows.
                Try
                    Dim inOrdinal As Integer = myDBConn.RetData.GetOrdinal("ScanRate")
                Catch ex As Exception
                    myDBConn.SQLString = "ALTER TABLE PACS_Ctrl_Def ADD ScanRate Int default('5') with values"
                    myDBConn.RunSQL(strErr)
                End Try
            End If

            myDBConn.SQLString = "Select * from sysobjects where name like 'PACS_Assoc_AXEs' and xtype like 'u'"

            If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            bolPACTableExists = False
            Do While myDBConn.RetData.Read()
                bolPACTableExists = True
                Exit Do
            Loop

            If bolPACTableExists = False Then
                ' PACS_Assoc_AXEs holds the reserved ranges per target, project and source
                ' controller. This form writes only StartAI/EndAI for %R and StartDI/EndDI for %Q.
                myDBConn.SQLString = "IF NOT EXISTS (SELECT name FROM sysobjects WHERE name = 'PACS_Assoc_AXEs' AND type = 'U') Begin Create Table PACS_Assoc_AXEs ( DFID Int IDENTITY, PACSName Nvarchar(50),  AssocProj Nvarchar(50), AssocAXE Nvarchar(50), StartAI Int,  EndAI Int,  StartAO Int,  EndAO Int,  StartDI Int,  EndDI Int,  StartDO Int,  EndDO Int ) End"

                If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            End If

            myDBConn.SQLString = "Select * from sysobjects where name like 'PACS_Data' and xtype like 'u'"

            If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            bolPACTableExists = False
            Do While myDBConn.RetData.Read()
                bolPACTableExists = True
                Exit Do
            Loop

            If bolPACTableExists = False Then
                ' PACS_Data holds one row per mapped tag. DataType is %Q or %R, PACAddress is the
                ' target address, and RegAddress is the source address text, which may end in F.
                myDBConn.SQLString = "IF NOT EXISTS (SELECT name FROM sysobjects WHERE name = 'PACS_Data' AND type = 'U') Begin Create Table PACS_Data ( DFID Int IDENTITY, PACSName Nvarchar(50),  AssocProj Nvarchar(50), AssocAXE Nvarchar(50), Tagname Nvarchar(50),  RegAddress Nvarchar(10),  DataType Nvarchar(2),  PACAddress Int,  RWFlag Nvarchar(1) ) End"

                If Not myDBConn.RunSQL(strErr) Then Throw New ArgumentException(strErr)
            End If

        Catch ex As Exception
            inErr = "Error creating PACs tables.  Err: " & ex.Message
            Try
                myDBConn = Nothing
            Catch
            End Try
            Exit Function
        End Try

        inErr = ""
        FCN_CreatePacTable = True

        Try
            myDBConn = Nothing
        Catch
        End Try

    End Function


    ''' <summary>
    ''' Loads the saved mapping of the selected target into lvwQTags and lvwRTags and rebuilds the
    ''' used flags from it. Both lists and all flags are cleared first, so afterwards the flags
    ''' describe only this target.
    ''' </summary>
    Private Sub cboPACCtrl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPACCtrl.SelectedIndexChanged
        Dim inName As Integer
        Dim inProj As Integer
        Dim inAXE As Integer
        Dim inType As Integer
        Dim inAddr As Integer
        Dim inTagname As Integer
        Dim inReg As Integer
        Dim inRW As Integer
        Dim inIndex As Integer
        Dim myDBConn As SQL_IF_MOST
        Dim inItem As System.Windows.Forms.ListViewItem
        Dim inWL As System.Windows.Forms.ListView
        Dim ErrMsg As String
        Dim inObject As Object

        ' All flags are cleared before loading, so addresses marked for the previous target do not
        ' stay taken.
        For inIndex = PACSRused.GetLowerBound(0) To PACSRused.GetUpperBound(0)
            PACSRused(inIndex) = False
        Next
        For inIndex = PACSQUsed.GetLowerBound(0) To PACSQUsed.GetUpperBound(0)
            PACSQUsed(inIndex) = False
        Next

        Cursor = Cursors.WaitCursor

        lvwQTags.BeginUpdate()
        lvwQTags.Sorting = SortOrder.None

        lvwRTags.BeginUpdate()
        lvwRTags.Sorting = SortOrder.None
        lvwQTags.Items.Clear()
        lvwRTags.Items.Clear()

        ' cboPACCtrl item i is stored at myPACs(i + 1) because element 0 is a placeholder. With no
        ' selection, SelectedIndex is -1, which gives 0, and nothing is loaded.
        inIndex = cboPACCtrl.SelectedIndex + 1

        If inIndex > 0 And inIndex <= myPACs.GetUpperBound(0) Then
            Try
                txtNodeNumber.Text = myPACs(inIndex).NodeNo.ToString
                myDBConn = New SQL_IF_MOST(myMstrDBConn)
                myDBConn.Database = "MTL_OCPCCMSTR"

                ' Rows are limited to this target, matched with LIKE against the quote-escaped
                ' name.
                myDBConn.SQLString = "Select * from PACS_Data where PACSName like 'Field01' order by DataType, AssocProj, AssocAXE, Tagname".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
                If Not myDBConn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)

                inName = myDBConn.RetData.GetOrdinal("PACSName")
                inProj = myDBConn.RetData.GetOrdinal("AssocProj")
                inAXE = myDBConn.RetData.GetOrdinal("AssocAXE")
                inTagname = myDBConn.RetData.GetOrdinal("Tagname")
                inReg = myDBConn.RetData.GetOrdinal("RegAddress")
                inType = myDBConn.RetData.GetOrdinal("DataType")
                inAddr = myDBConn.RetData.GetOrdinal("PACAddress")
                inRW = myDBConn.RetData.GetOrdinal("RWFlag")

                ' Rows arrive ordered by type, project, controller and tag. A DataType other than
                ' %Q or %R raises; the Catch logs it and stops loading the remaining rows.
                Do While myDBConn.RetData.Read()
                    inObject = myDBConn.RetData.GetValue(inType)
                    If (inObject = "%Q") Then
                        inWL = lvwQTags
                    ElseIf (inObject = "%R") Then
                        inWL = lvwRTags
                    Else
                        Throw New ArgumentException("Invalid data type found in PACS Data.")
                    End If
                    inItem = inWL.Items.Add(myDBConn.RetData(inProj))
                    inItem.SubItems.Add(myDBConn.RetData(inAXE))
                    inItem.SubItems.Add(myDBConn.RetData(inTagname))
                    ' Target addresses are shown with five digits, e.g. 7 becomes 00007. The
                    ' Delete handler reads the first five characters back as the address.
                    inItem.SubItems.Add(myDBConn.RetData(inAddr).ToString.PadLeft(5, "0"c))
                    inItem.SubItems.Add(myDBConn.RetData(inReg))
                    inItem.SubItems.Add(myDBConn.RetData(inRW))
                    ' Marks the address as taken. A %R float also takes the next address, so a
                    ' float at 120 marks both 120 and 121.
                    If myDBConn.RetData.GetValue(inType) = "%Q" Then
                        PACSQUsed(myDBConn.RetData.GetValue(inAddr)) = True
                    Else
                        PACSRused(myDBConn.RetData.GetValue(inAddr)) = True
                        If myDBConn.RetData(inReg).ToString.EndsWith("F") Then PACSRused(myDBConn.RetData.GetValue(inAddr) + 1) = True
                    End If

                Loop
            Catch ex As Exception
                LogError("Error reading data from PACS data table." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", False)
            End Try
            Try
                myDBConn = Nothing
            Catch ex As Exception
            End Try
            ' The reserved ranges depend on the target as well, so they are reloaded. A freshly
            ' loaded mapping matches the database, so Save is switched off and Build on.
            FCN_GetAXEInfo()
            btnSave.Enabled = False
            btnBuild.Enabled = True

        End If
        lvwQTags.EndUpdate()
        lvwRTags.EndUpdate()
        ' The search arrays are rebuilt here, after the lists are complete, so that tag queries
        ' and drops see the loaded mapping.
        FCN_MakeSortedArray(lvwQTags, PACSQArray)
        FCN_MakeSortedArray(lvwRTags, PACSRArray)
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Adds a target definition through the frmPACSinfo dialog, starting with node 1 and scan rate
    ''' 5. flgApplyChanges starts as cancel, so closing the dialog any way other than applying does
    ''' nothing. A name equal to an existing one is refused; the typed name is trimmed for this
    ''' check.
    ''' </summary>
    Private Sub btnNewCtrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewCtrl.Click
        Dim inIndex As Integer
        Dim myDBConn As SQL_IF_MOST
        Dim dlgObj As New frmPACSinfo
        dlgObj.flgApplyChanges = frmPACSinfo.ChgType.chgCancel
        dlgObj.btnDelete.Visible = False

        dlgObj.txtScanRate.Text = "5"
        dlgObj.txtNode.Text = "1"
        dlgObj.ShowDialog()
        Dim inErr As String
        If dlgObj.flgApplyChanges = frmPACSinfo.ChgType.chgApply Then
            For inIndex = 1 To myPACs.GetUpperBound(0)
                ' CompareMethod.Text ignores case, so Line1 and LINE1 count as the same name.
                If StrComp(dlgObj.txtName.Text.Trim, myPACs(inIndex).Name, CompareMethod.Text) = 0 Then
                    MessageBox.Show("PACS Controller name already exists." & vbCr & vbCr & "Use edit to change this value.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Next inIndex
            myDBConn = New SQL_IF_MOST(myMstrDBConn)
            myDBConn.Database = "MTL_OCPCCMSTR"
            ' Every value, numbers included, is written as a quoted literal after quote doubling.
            myDBConn.SQLString = "Insert into PACS_Ctrl_Def (PACSName, NodeNumber, IPAddr1, IPAddr2, IPAddr3, IPAddr4, ScanRate)  Values ('Field01','Field02','Field03','Field04','Field05','Field06', 'Field07')"
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field01", FCN_SqlText(dlgObj.txtName.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field02", FCN_SqlText(dlgObj.txtNode.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field03", FCN_SqlText(dlgObj.txtIP1.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field04", FCN_SqlText(dlgObj.txtIP2.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field05", FCN_SqlText(dlgObj.txtIP3.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field06", FCN_SqlText(dlgObj.txtIP4.Text))
            myDBConn.SQLString = myDBConn.SQLString.Replace("Field07", FCN_SqlText(dlgObj.txtScanRate.Text))
            If Not myDBConn.RunSQL(inErr) Then
                MessageBox.Show(inErr, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                LogError("Created new PACS controller: " & dlgObj.txtName.Text & ", Node: " & dlgObj.txtNode.Text & ", Scan Rate: " & dlgObj.txtScanRate.Text & ", IP1: " & dlgObj.txtIP1.Text & ", IP2: " & dlgObj.txtIP2.Text & ", IP3: " & dlgObj.txtIP3.Text & ", IP4: " & dlgObj.txtIP4.Text, EventLogEntryType.Information, "", False)
                ' Reloading selects the first target; setting Text afterwards switches to the new
                ' one.
                FCN_GetPACCtrls()
                cboPACCtrl.Text = dlgObj.txtName.Text
                cboPACCtrl.Enabled = True
            End If
            Try
                dlgObj = Nothing
            Catch
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Starts a drag of ListView1's selected tags while the left button is held. The drag carries
    ''' only the register space as text, such as 4; the drop handlers read the tags from
    ''' ListView1.SelectedItems themselves. The ranges must be complete and saved first, and all
    ''' selected tags must share one space.
    ''' </summary>
    Private Sub ListView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseMove
        If e.Button = MouseButtons.Left Then
            If Not FCN_CheckRanges() Then Exit Sub
            Dim inRegType As Integer
            Dim inItem As ListViewItem
            inRegType = -1
            For Each inItem In ListView1.SelectedItems
                If inRegType = -1 Then
                    ' The space comes from the first six address characters, so 400123 F gives 4.
                    ' With nothing selected it stays -1, which neither target list accepts.
                    inRegType = CType(inItem.SubItems.Item(1).Text.Substring(0, 6), Integer) \ 100000
                ElseIf inRegType <> CType(inItem.SubItems.Item(1).Text.Substring(0, 6), Integer) \ 100000 Then
                    MessageBox.Show("All tags being mapped must be in the same register space.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next

            ' Spaces 0 and 1 highlight the %Q list, and any other space highlights the %R list.
            ' ListView1_MouseUp restores the colors.
            If inRegType < 2 Then
                lvwQTags.BackColor = Color.LightGoldenrodYellow
            Else
                lvwRTags.BackColor = Color.LightGoldenrodYellow
            End If

            ListView1.DoDragDrop(inRegType.ToString, DragDropEffects.All)

        End If
    End Sub


    ''' <summary>
    ''' Accepts the drag only for spaces 0 and 1. Data that does not convert to a number leaves the
    ''' effect at none.
    ''' </summary>
    Private Sub lvwQTags_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwQTags.DragEnter
        ' Check to see if you can handle the format of the data being dragged. 
        ' If so, allow the user to move the item by setting the drag effect.

        Try
            Dim inType As Integer
            inType = CLng(e.Data.GetData(DataFormats.StringFormat, True))
            If inType = 0 Or inType = 1 Then
                e.Effect = DragDropEffects.All
            End If
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Gives each selected, not yet mapped tag a free %Q address inside the saved range. Tags with
    ''' addresses up to 100000 get flag W and are placed from the top down. Others get flag R and
    ''' are placed from the bottom up, so the two kinds grow toward each other. The first tag that
    ''' finds no room shows a warning and stops the rest. Any exception is swallowed, and the search
    ''' array is rebuilt either way.
    ''' </summary>
    Private Sub lvwQTags_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwQTags.DragDrop
        Try
            Dim AddrType As Integer
            AddrType = CLng(e.Data.GetData(DataFormats.StringFormat, True))
            If AddrType = 0 Or AddrType = 1 Then
                Dim inStart As Integer
                Dim inEnd As Integer
                Dim i As Integer
                Dim okItem As Boolean
                Dim inNewItem As ListViewItem
                Dim intAddr As Integer
                Dim inOldITem As ListViewItem
                Dim strRW As String
                inStart = CType(txtPCQStart.Text, Integer)
                ' The search top is one below the end value, so the end address itself is never
                ' allocated here. With a range of 10 to 20, the first W tag gets 19 and the next
                ' 18, while the first R tag gets 10 and then 11.
                inEnd = CType(txtPCQEnd.Text, Integer) - 1
                Dim inProjCtrl As String = cboProjects.Text & "_" & cboControllers.Text & "_"
                ' Tags already mapped for this project and controller are skipped without a
                ' message.
                For Each inOldITem In ListView1.SelectedItems
                    If FCN_SearchStringArray(PACSQArray, inProjCtrl & inOldITem.Text, 0, False) = -1 Then
                        ' intAddr is the source address: 000005 gives 5, and 100017 gives 100017.
                        intAddr = CType(inOldITem.SubItems.Item(1).Text, Integer)
                        okItem = False
                        If intAddr <= 100000 Then
                            For i = inEnd To inStart Step -1
                                If Not PACSQUsed(i) Then
                                    okItem = True
                                    ' Moving inEnd or inStart past the taken address means later
                                    ' tags in the same drop start their search beyond it.
                                    inEnd = i - 1
                                    PACSQUsed(i) = True
                                    strRW = "W"
                                    Exit For
                                End If
                            Next
                        Else
                            For i = inStart To inEnd
                                If Not PACSQUsed(i) Then
                                    okItem = True
                                    inStart = i + 1
                                    PACSQUsed(i) = True
                                    strRW = "R"
                                    Exit For
                                End If
                            Next
                        End If
                        ' Any placement makes the lists differ from PACS_Data, so Save is enabled
                        ' and Build disabled until the mapping is saved.
                        If okItem = True Then
                            inNewItem = lvwQTags.Items.Add(cboProjects.Text)
                            inNewItem.SubItems.Add(cboControllers.Text)
                            inNewItem.SubItems.Add(inOldITem.Text)
                            ' After Exit For, the loop variable i still holds the taken address;
                            ' it is shown padded to five digits.
                            inNewItem.SubItems.Add(i.ToString.PadLeft(5, "0"c))
                            inNewItem.SubItems.Add(inOldITem.SubItems.Item(1).Text)
                            inNewItem.SubItems.Add(strRW)
                            btnSave.Enabled = True
                            btnBuild.Enabled = False
                        Else
                            MessageBox.Show("Insufficient room to add all %Q tags.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        ' Rebuilt after the drop, also after an exception, so newly added rows count as mapped.
        FCN_MakeSortedArray(lvwQTags, PACSQArray)

    End Sub

    ''' <summary>
    ''' Restores both target lists' colors after the drag highlight.
    ''' </summary>
    Private Sub ListView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseUp
        lvwQTags.BackColor = ListView1.BackColor
        lvwRTags.BackColor = ListView1.BackColor
    End Sub

    ''' <summary>
    ''' Opens the dialog for the target shown in cboPACCtrl, with its name locked. Apply updates the
    ''' node, IPs and scan rate. Delete, after confirmation, removes the definition and then its
    ''' PACS_Data rows. Either success reloads the definitions and reselects a target.
    ''' </summary>
    Private Sub btnEditCtrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditCtrl.Click
        Dim inIndex As Integer
        Dim myDBConn As SQL_IF_MOST
        Dim dlgObj As frmPACSinfo

        Dim strStatus As String
        For inIndex = 1 To myPACs.GetUpperBound(0)
            If StrComp(myPACs(inIndex).Name, cboPACCtrl.Text, CompareMethod.Text) = 0 Then
                dlgObj = New frmPACSinfo
                dlgObj.flgApplyChanges = frmPACSinfo.ChgType.chgCancel
                dlgObj.txtName.Text = myPACs(inIndex).Name
                dlgObj.txtNode.Text = myPACs(inIndex).NodeNo.ToString
                dlgObj.txtScanRate.Text = myPACs(inIndex).ScanRate.ToString
                dlgObj.txtIP1.Text = myPACs(inIndex).IP1
                dlgObj.txtIP2.Text = myPACs(inIndex).IP2
                dlgObj.txtIP3.Text = myPACs(inIndex).IP3
                dlgObj.txtIP4.Text = myPACs(inIndex).IP4
                dlgObj.btnDelete.Visible = True
                dlgObj.txtName.Enabled = False
                dlgObj.ShowDialog()
                If dlgObj.flgApplyChanges = frmPACSinfo.ChgType.chgApply Then
                    myDBConn = New SQL_IF_MOST(myMstrDBConn)
                    myDBConn.Database = "MTL_OCPCCMSTR"
                    myDBConn.SQLString = "Update PACS_Ctrl_Def Set NodeNumber = 'Field02', IPAddr1 = 'Field03', IPAddr2 = 'Field04', IPAddr3 = 'Field05', IPAddr4 = 'Field06', ScanRate = 'Field07' where PACSName like 'Field01'"

                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field01", FCN_SqlText(dlgObj.txtName.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field02", FCN_SqlText(dlgObj.txtNode.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field03", FCN_SqlText(dlgObj.txtIP1.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field04", FCN_SqlText(dlgObj.txtIP2.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field05", FCN_SqlText(dlgObj.txtIP3.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field06", FCN_SqlText(dlgObj.txtIP4.Text))
                    myDBConn.SQLString = myDBConn.SQLString.Replace("Field07", FCN_SqlText(dlgObj.txtScanRate.Text))
                    If Not myDBConn.RunSQL(strStatus) Then
                        MessageBox.Show(strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else

                        LogError("Edited PACS controller: " & dlgObj.txtName.Text & ", Node: " & dlgObj.txtNode.Text & ", Scan Rate: " & dlgObj.txtScanRate.Text & ", IP1: " & dlgObj.txtIP1.Text & ", IP2: " & dlgObj.txtIP2.Text & ", IP3: " & dlgObj.txtIP3.Text & ", IP4: " & dlgObj.txtIP4.Text, EventLogEntryType.Information, "", False)
                        FCN_GetPACCtrls()
                        cboPACCtrl.Text = dlgObj.txtName.Text
                        cboPACCtrl.Enabled = True
                    End If
                ElseIf dlgObj.flgApplyChanges = frmPACSinfo.ChgType.chgDelete Then
                    ' The mapping rows are deleted only after the definition delete has succeeded.
                    If MessageBox.Show("Are you sure you want to delete " & myPACs(inIndex).Name & "?", MsgBoxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        myDBConn = New SQL_IF_MOST(myMstrDBConn)
                        myDBConn.Database = "MTL_OCPCCMSTR"
                        myDBConn.SQLString = "Delete from  PACS_Ctrl_Def where PACSName like 'Field01'"

                        myDBConn.SQLString = myDBConn.SQLString.Replace("Field01", FCN_SqlText(dlgObj.txtName.Text))
                        If Not myDBConn.RunSQL(strStatus) Then
                            MessageBox.Show(strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            myDBConn.SQLString = "Delete from  PACS_Data where PACSName like 'Field01'"

                            myDBConn.SQLString = myDBConn.SQLString.Replace("Field01", FCN_SqlText(dlgObj.txtName.Text))
                            If Not myDBConn.RunSQL(strStatus) Then
                                MessageBox.Show(strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Else
                                LogError("Deleted PACS controller: " & dlgObj.txtName.Text, EventLogEntryType.Information, "", False)
                                FCN_GetPACCtrls()
                                ' After a delete, the first remaining target is selected, or the
                                ' combo is disabled if none remain.
                                If cboPACCtrl.Items.Count > 0 Then
                                    cboPACCtrl.Text = CStr(cboPACCtrl.Items(0))
                                    cboPACCtrl.Enabled = True
                                Else
                                    cboPACCtrl.Enabled = False
                                End If
                            End If
                        End If
                    End If
                End If
                Try
                    dlgObj = Nothing
                Catch
                End Try
                Try
                    myDBConn = Nothing
                Catch
                End Try
                ' Only the first name match is handled.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validates all four range boxes. An empty box is accepted here, because FCN_CheckRanges
    ''' demands a value before any drag. A non-numeric value, or one outside PACS_Res_MinVal to
    ''' PACS_Res_MaxVal, cancels the focus change so the user must correct it.
    ''' </summary>
    Private Sub txtPCQStart_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPCQStart.Validating, txtPCRStart.Validating, txtPCQEnd.Validating, txtPCREnd.Validating
        Dim inValue As Integer
        Dim inText As System.Windows.Forms.TextBox
        Dim inType As String
        ' sender.name is late bound; it picks the box and the label used in the messages.
        Select Case sender.name
            Case txtPCQStart.Name
                inText = txtPCQStart
                inType = "%Q start"
            Case txtPCRStart.Name
                inText = txtPCRStart
                inType = "%R start"
            Case txtPCQEnd.Name
                inText = txtPCQEnd
                inType = "%Q end"
            Case txtPCREnd.Name
                inText = txtPCREnd
                inType = "%R end"
            Case Else
                Exit Sub
        End Select
        e.Cancel = False
        If inText.Text.Trim = "" Then Exit Sub

        If Not FCN_CheckNumeric(inText.Text, False) Then
            MessageBox.Show("The " & inType & " start value must be numeric.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            inText.Focus()
            e.Cancel = True
        Else
            inValue = CInt(inText.Text)
            If inValue < PACS_Res_MinVal Or inValue > PACS_Res_MaxVal Then
                MessageBox.Show("The " & inType & " start value must between " & PACS_Res_MinVal.ToString & " and " & PACS_Res_MaxVal.ToString, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                inText.Focus()
                e.Cancel = True

            End If
        End If

    End Sub
    ''' <summary>
    ''' Gate checked before a drag starts. Returns True only when all four range boxes are filled,
    ''' the ranges are saved (btnSaveAXE disabled), and neither start is above its end; an equal
    ''' start and end pass. Each failure shows a message and moves focus to the box to fix.
    ''' </summary>
    Private Function FCN_CheckRanges() As Boolean
        Dim bolOK As Boolean = False
        If txtPCREnd.Text.Trim = "" Or _
            txtPCRStart.Text.Trim = "" Or _
            txtPCQEnd.Text.Trim = "" Or _
            txtPCQStart.Text.Trim = "" Then
            MessageBox.Show("You must complete the starting and ending addresses for this controller before you can continue.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPCRStart.Focus()
        ElseIf btnSaveAXE.Enabled Then
            MessageBox.Show("The starting adress and end address have changed." & vbCr & vbCr & _
                      "You must save these addresses before you can map any data to the PACS controller.", _
                      MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnSaveAXE.Focus()
        Else
            Try
                If CType(txtPCRStart.Text, Integer) > CType(txtPCREnd.Text, Integer) Then
                    MessageBox.Show("The start address of the %R registers must be less than the end address.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPCRStart.Focus()
                    Exit Function
                ElseIf CType(txtPCQStart.Text, Integer) > CType(txtPCQEnd.Text, Integer) Then
                    MessageBox.Show("The start address of the %Q registers must be less than the end address.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPCQStart.Focus()
                    Exit Function
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtPCRStart.Focus()
                Exit Function
            End Try
            bolOK = True
        End If
        Return bolOK
    End Function

    ''' <summary>
    ''' Replaces the stored mapping of the selected target with the contents of both lists. All of
    ''' its PACS_Data rows are deleted, then one row is inserted per list item. On success Save is
    ''' disabled and Build enabled. On failure the error is logged and both buttons stay as they
    ''' were.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim inIndex As Integer
        Dim myDBConn As SQL_IF_MOST
        Dim ErrMsg As String
        Dim sqlstr As String
        Try
            Cursor = Cursors.WaitCursor
            myDBConn = New SQL_IF_MOST(myMstrDBConn)
            myDBConn.Database = "MTL_OCPCCMSTR"
            ' The delete matches the quote-escaped target name, so rows of other targets are
            ' untouched.
            myDBConn.SQLString = "Delete from PACS_Data where PACSName like 'Field01'".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            If Not myDBConn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)

            ' Do %Q data.
            sqlstr = "Insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag)  Values ('Field01','Field02','Field03','Field04','Field05','Field06', 'Field07', 'Field08')".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            ' The template keeps Field03 to Field08. Each row starts again from this template, so
            ' one row's values never carry into the next.
            sqlstr = sqlstr.Replace("Field02", "%Q")
            Dim intCount As Integer
            Dim inItem As System.Windows.Forms.ListViewItem
            For intCount = 0 To lvwQTags.Items.Count - 1
                inItem = lvwQTags.Items(intCount)
                ' inItem.Text is the project, and SubItems 1 to 5 hold the source controller,
                ' target address, source address and R/W flag. These go into AssocProj, AssocAXE,
                ' Tagname, PACAddress, RegAddress and RWFlag in that order.
                myDBConn.SQLString = sqlstr.Replace("Field03", FCN_SqlText(inItem.Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field04", FCN_SqlText(inItem.SubItems(1).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field05", FCN_SqlText(inItem.SubItems(2).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field06", FCN_SqlText(inItem.SubItems(3).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field07", FCN_SqlText(inItem.SubItems(4).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field08", FCN_SqlText(inItem.SubItems(5).Text))
                If Not myDBConn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)
                inItem = Nothing
            Next

            ' Do %R data.
            sqlstr = "Insert into PACS_Data (PACSName, DataType, AssocProj, AssocAXE, Tagname, PACAddress, RegAddress, RWFlag)  Values ('Field01','Field02','Field03','Field04','Field05','Field06', 'Field07', 'Field08')".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            sqlstr = sqlstr.Replace("Field02", "%R")
            Dim inRegItem As System.Windows.Forms.ListViewItem
            For intCount = 0 To lvwRTags.Items.Count - 1
                inRegItem = lvwRTags.Items(intCount)
                myDBConn.SQLString = sqlstr.Replace("Field03", FCN_SqlText(inRegItem.Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field04", FCN_SqlText(inRegItem.SubItems(1).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field05", FCN_SqlText(inRegItem.SubItems(2).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field06", FCN_SqlText(inRegItem.SubItems(3).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field07", FCN_SqlText(inRegItem.SubItems(4).Text))
                myDBConn.SQLString = myDBConn.SQLString.Replace("Field08", FCN_SqlText(inRegItem.SubItems(5).Text))
                If Not myDBConn.RunSQL(ErrMsg) Then Throw New ArgumentException(ErrMsg)
                inRegItem = Nothing
            Next
        Catch ex As Exception
            Cursor = Cursors.Default
            LogError("Error saving PACS data for " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
            Exit Sub
        End Try
        ' Success is logged as information only after both lists have been written.
        LogError("PACS data saved for " & cboPACCtrl.Text & ".", EventLogEntryType.Information, "", False)
        btnSave.Enabled = False
        btnBuild.Enabled = True
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' The %R list accepts only spaces 3 and 4.
    ''' </summary>
    Private Sub lvwRTags_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwRTags.DragEnter

        Try
            Dim AddrType As Integer
            AddrType = CLng(e.Data.GetData(DataFormats.StringFormat, True))
            If AddrType = 3 Or AddrType = 4 Then
                e.Effect = DragDropEffects.All
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gives each selected, not yet mapped tag a free %R address. The search starts four above the
    ''' %R start, because btnBuild_Click writes one clock register per device slot at the start plus
    ''' 0 to 3. Space 3 tags, and space 4 tags whose name ends in _RE, get flag R and are placed
    ''' upward. Other space 4 tags get W and are placed downward from the end.
    ''' </summary>
    Private Sub lvwRTags_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwRTags.DragDrop
        Try
            Dim AddrType As Integer

            AddrType = CLng(e.Data.GetData(DataFormats.StringFormat, True))
            If AddrType = 3 Or AddrType = 4 Then
                Dim inStart As Integer
                Dim inEnd As Integer
                Dim i As Integer
                Dim okItem As Boolean
                Dim inNewItem As ListViewItem
                Dim intAddr As Integer
                Dim inOldITem As ListViewItem
                Dim strRW As String
                Dim strAddr As String
                Dim inAddrValue As Integer
                ' Example: an %R range of 100 to 200 leaves 100 to 103 for the clocks; R tags
                ' start at 104 and W tags at 200.
                inStart = CType(txtPCRStart.Text, Integer) + 4
                inEnd = CType(txtPCREnd.Text, Integer)
                Dim inProjCtrl As String = cboProjects.Text & "_" & cboControllers.Text & "_"
                For Each inOldITem In ListView1.SelectedItems
                    ' Tags already mapped for this project and controller are skipped without a
                    ' message.
                    If FCN_SearchStringArray(PACSRArray, inProjCtrl & inOldITem.Text, 0, False) = -1 Then
                        strAddr = inOldITem.SubItems.Item(1).Text
                        intAddr = CType(strAddr.Substring(0, 6), Integer)
                        okItem = False
                        ' Addresses of 400000 and above are space 4.
                        If intAddr < 400000 Then
                            strRW = "R"
                        Else
                            strRW = "W"
                            If inOldITem.Text.EndsWith("_RE") Then
                                strRW = "R"
                            End If
                        End If
                        If strRW = "W" Then
                            ' A float needs two adjacent free registers. Going down it takes i - 1
                            ' and i and records i - 1: with 200 and 199 free it records 199, and
                            ' the next search starts at 198. An occupied neighbor makes the loop
                            ' try the next lower i.
                            For i = inEnd To inStart Step -1
                                If Not PACSRused(i) Then
                                    If strAddr.EndsWith("F") Then   ' Look for 2 open regs for Flaoting point values.
                                        If i - 1 >= inStart Then
                                            If Not PACSRused(i - 1) Then
                                                PACSRused(i) = True
                                                PACSRused(i - 1) = True
                                                okItem = True
                                                inEnd = i - 2
                                                inAddrValue = i - 1
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        PACSRused(i) = True
                                        okItem = True
                                        inAddrValue = i
                                        inEnd = i - 1
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            ' Going up, a float takes i and i + 1 and records i: with 104 and 105
                            ' free it records 104, and the next search starts at 106. In both
                            ' directions the lower register is the one stored, which is what the
                            ' Delete handler and the load code free or mark together with the
                            ' register above it.
                            For i = inStart To inEnd
                                If Not PACSRused(i) Then
                                    If strAddr.EndsWith("F") Then
                                        If i + 1 <= inEnd Then
                                            If Not PACSRused(i + 1) Then
                                                PACSRused(i) = True
                                                PACSRused(i + 1) = True
                                                okItem = True
                                                inStart = i + 2
                                                inAddrValue = i
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        PACSRused(i) = True
                                        okItem = True
                                        inStart = i + 1
                                        inAddrValue = i
                                        Exit For
                                    End If
                                End If
                            Next

                        End If
                        ' Any placement makes the lists differ from PACS_Data, so Save is enabled
                        ' and Build disabled.
                        If okItem = True Then
                            inNewItem = lvwRTags.Items.Add(cboProjects.Text)
                            inNewItem.SubItems.Add(cboControllers.Text)
                            inNewItem.SubItems.Add(inOldITem.Text)
                            inNewItem.SubItems.Add(inAddrValue.ToString.PadLeft(5, "0"c))
                            inNewItem.SubItems.Add(inOldITem.SubItems.Item(1).Text)
                            inNewItem.SubItems.Add(strRW)
                            btnSave.Enabled = True
                            btnBuild.Enabled = False
                        Else
                            MessageBox.Show("Insufficient room to add all %R tags.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        ' Rebuilt after the drop, also after an exception, so newly added rows count as mapped.
        FCN_MakeSortedArray(lvwRTags, PACSRArray)

    End Sub

    ''' <summary>
    ''' Saves the reserved %R and %Q ranges for the current target, project and controller. Each
    ''' range is first checked against the ranges of every other pair on the same target; a conflict
    ''' names that pair and stops. If both checks pass, the pair's old row is replaced, and
    ''' btnSaveAXE is disabled so FCN_CheckRanges allows dragging.
    ''' </summary>
    Private Sub btnSaveAXE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAXE.Click
        Dim strStatus As String
        Dim inProj As Integer
        Dim inName As Integer
        Dim myMiniDB As SQL_IF_MOST
        Try
            myMiniDB = New SQL_IF_MOST(myMstrDBConn)
            myMiniDB.Database = "MTL_OCPCCMSTR"
            ' Check for range overlap with other data.
            myMiniDB.SQLString = "Select * from PACS_Assoc_AXEs where PACSName like 'Field01' and not ((AssocProj like 'Field02') and (AssocAXE like 'Field03')) and ((StartAI <= Field05) and (EndAI >= Field04))".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            ' Two ranges overlap when each one starts no later than the other ends. A stored 100
            ' to 199 against a new 150 to 250 gives 100 <= 250 and 199 >= 150, which is a
            ' conflict; a new 200 to 250 is not.
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field02", FCN_SqlText(cboProjects.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field03", FCN_SqlText(cboControllers.Text))
            ' CInt turns the box values into numbers placed in the query without quotes. An empty
            ' or non-numeric box raises, and the Catch logs it.
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field04", CInt(txtPCRStart.Text).ToString)
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field05", CInt(txtPCREnd.Text).ToString)
            If Not myMiniDB.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

            ' Any returned row is a conflict, and only the first one is reported.
            Do While myMiniDB.RetData.Read()
                inProj = myMiniDB.RetData.GetOrdinal("AssocProj")
                inName = myMiniDB.RetData.GetOrdinal("AssocAXE")
                strStatus = "This range of %R addresses conflicts with the range used in the "
                strStatus = strStatus & myMiniDB.RetData.GetValue(inName) & " controller in the "
                strStatus = strStatus & myMiniDB.RetData.GetValue(inProj) & " project."
                strStatus = strStatus & vbCr & vbCr & "Change the values and save the data."
                MessageBox.Show(strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPCRStart.Focus()
                Exit Sub

            Loop
            ' The same overlap test runs for the %Q range against StartDI and EndDI.
            myMiniDB.SQLString = "Select * from PACS_Assoc_AXEs where PACSName like 'Field01' and not ((AssocProj like 'Field02') and (AssocAXE like 'Field03')) and ((StartDI <= Field05) and (EndDI >= Field04))".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field02", FCN_SqlText(cboProjects.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field03", FCN_SqlText(cboControllers.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field04", CInt(txtPCQStart.Text).ToString)
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field05", CInt(txtPCQEnd.Text).ToString)
            If Not myMiniDB.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

            Do While myMiniDB.RetData.Read()
                inProj = myMiniDB.RetData.GetOrdinal("AssocProj")
                inName = myMiniDB.RetData.GetOrdinal("AssocAXE")
                strStatus = "This range of %Q addresses conflicts with the range used in the "
                strStatus = strStatus & myMiniDB.RetData.GetValue(inName) & " controller in the "
                strStatus = strStatus & myMiniDB.RetData.GetValue(inProj) & " project."
                strStatus = strStatus & vbCr & vbCr & "Change the values and save the data."
                MessageBox.Show(strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPCQStart.Focus()
                Exit Sub

            Loop

            ' Deleting before inserting keeps a single row per target, project and controller.
            myMiniDB.SQLString = "Delete from PACS_Assoc_AXEs where PACSName like 'Field01'  and AssocProj like 'Field02' and AssocAXE like 'Field03'".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field02", FCN_SqlText(cboProjects.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field03", FCN_SqlText(cboControllers.Text))
            If Not myMiniDB.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

            ' The %R range goes into StartAI and EndAI, and the %Q range into StartDI and EndDI;
            ' ReadAXEInfo reads them back in the same way.
            myMiniDB.SQLString = "Insert into PACS_Assoc_AXEs (PACSName, AssocProj, AssocAXE, StartAI, EndAI, StartDI, EndDI)  Values ('Field01','Field02','Field03','Field04','Field05','Field06','Field07')".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field02", FCN_SqlText(cboProjects.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field03", FCN_SqlText(cboControllers.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field04", FCN_SqlText(txtPCRStart.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field05", FCN_SqlText(txtPCREnd.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field06", FCN_SqlText(txtPCQStart.Text))
            myMiniDB.SQLString = myMiniDB.SQLString.Replace("Field07", FCN_SqlText(txtPCQEnd.Text))
            If Not myMiniDB.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)
            LogError("Saved reserved area for PACS controller: " & cboPACCtrl.Text & _
                        ", Project: " & cboProjects.Text & _
                        ", 8000 controller: " & cboControllers.Text & _
                        ", %R Start: " & txtPCRStart.Text & _
                        ", %R End: " & txtPCREnd.Text & _
                        ", %Q Start: " & txtPCQStart.Text & _
                        ", %Q End: " & txtPCQEnd.Text, EventLogEntryType.Information, "", False)
            btnSaveAXE.Enabled = False
        Catch ex As Exception
            LogError("Error writing controller indices." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
        End Try
        Try
            myMiniDB = Nothing
        Catch
        End Try
    End Sub

    Private Sub cboProjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProjects.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The Delete key removes the selected rows from either target list and frees their addresses.
    ''' The address comes from the first five characters of the target address column. A float,
    ''' recognized by the F at the end of the source address, frees the next address too. Save is
    ''' then enabled, Build disabled, and the search array rebuilt, so the next tag query lists
    ''' those tags again.
    ''' </summary>
    Private Sub lvwQTags_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwRTags.KeyDown, lvwQTags.KeyDown
        If e.KeyCode = Keys.Delete Then
            Dim inLVW As ListView
            Dim isQLV As Boolean
            Dim inItem As ListViewItem
            Dim inAddr As Integer
            Dim isFloat As Boolean
            Select Case sender.name
                Case lvwQTags.Name
                    inLVW = lvwQTags
                    isQLV = True
                Case lvwRTags.Name
                    inLVW = lvwRTags
                    isQLV = False
                Case Else
                    Exit Sub
            End Select
            For Each inItem In inLVW.SelectedItems
                inAddr = CType(inItem.SubItems(3).Text.Substring(0, 5), Integer)
                isFloat = False
                If inItem.SubItems(4).Text.EndsWith("F") Then
                    isFloat = True
                End If
                If isQLV Then
                    PACSQUsed(inAddr) = False
                    If isFloat Then PACSQUsed(inAddr + 1) = False
                Else
                    PACSRused(inAddr) = False
                    If isFloat Then PACSRused(inAddr + 1) = False
                End If
                inItem.Remove()
                btnSave.Enabled = True
                btnBuild.Enabled = False
            Next
            If isQLV Then
                FCN_MakeSortedArray(lvwQTags, PACSQArray)
            Else
                FCN_MakeSortedArray(lvwRTags, PACSRArray)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Any edit to a range box marks the ranges as unsaved, which blocks dragging until
    ''' btnSaveAXE_Click succeeds. FCN_GetAXEInfo turns this off again after it loads saved values.
    ''' </summary>
    Private Sub txtPCQStart_TextChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPCQStart.TextChanged, txtPCRStart.TextChanged, txtPCQEnd.TextChanged, txtPCREnd.TextChanged
        btnSaveAXE.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds communication records for the selected target from its saved PACS_Data rows. First,
    ''' for each project, old RemoteDeviceMapping rows for the target's device names are deleted,
    ''' and one row is inserted per tag and configured IP slot. Next, each project and controller
    ''' pair gets one clock row per IP slot. Last, a CSV import file listing every mapped tag with
    ''' its type and target address is written to TempFolder. Errors are logged and stop the build
    ''' at the point where they occur.
    ''' </summary>
    Private Sub btnBuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuild.Click
        Dim inName As Integer
        Dim inProj As Integer
        Dim inAXE As Integer
        Dim inTagname As Integer
        Dim inReg As Integer
        Dim inType As Integer
        Dim inAddr As Integer
        Dim inRW As Integer
        Dim inARegs As SQL_IF_MOST
        Dim inFC As String
        Dim strIP As String
        Dim inNetD As SQL_IF_MOST
        Dim strStatus As String
        Dim inDeviceCount As Integer
        Dim inIndex As Integer
        Dim inCount As Integer
        Dim inPACSIndex As Integer = -1
        Dim curproj As String
        Dim inNumberRegs As Integer
        Dim PLCName As String
        Dim strIPaddr As String
        Dim inIPNumeric As UtilityModule.myIntConversions
        Dim inDevNode As Integer
        Dim strActive As String
        Dim Rnum As Integer
        Dim inLocalAddr As Integer
        Dim inIOType As Integer
        Dim inNodeNo As Integer
        Dim inRate As String
        ' Finds the definition by exact name. Its node number, scan rate and IPs are used for
        ' every device row.
        For inIndex = 0 To myPACs.GetUpperBound(0)
            If myPACs(inIndex).Name = cboPACCtrl.Text Then
                inNodeNo = myPACs(inIndex).NodeNo
                inRate = myPACs(inIndex).ScanRate.ToString
                inPACSIndex = inIndex
                Exit For
            End If
        Next
        If inPACSIndex = -1 Then
            MessageBox.Show("Could not find matching PACS Controller name.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            inARegs = New SQL_IF_MOST(myMstrDBConn)
            inARegs.Database = "MTL_OCPCCMSTR"
            ' Ordering by project lets the loop below open each project database once and delete
            ' its old rows once.
            inARegs.SQLString = "Select * from PACS_Data where PACsName like 'Field01' order by AssocProj, AssocAXE, PACAddress".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
            If Not inARegs.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

            inName = inARegs.RetData.GetOrdinal("PACSName")
            inProj = inARegs.RetData.GetOrdinal("AssocProj")
            inAXE = inARegs.RetData.GetOrdinal("AssocAXE")
            inTagname = inARegs.RetData.GetOrdinal("Tagname")
            inReg = inARegs.RetData.GetOrdinal("RegAddress")
            inType = inARegs.RetData.GetOrdinal("DataType")
            inAddr = inARegs.RetData.GetOrdinal("PACAddress")
            inRW = inARegs.RetData.GetOrdinal("RWFlag")
        Catch ex As Exception
            LogError("Error retrieving PACS controller data for controller " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
            Exit Sub
        End Try

        Try
            curproj = ""
            ' Device names are PLCName followed by _1 to _4, one per IP slot.
            PLCName = DevNamePre & cboPACCtrl.Text
            inCount = 0
            Do While inARegs.RetData.Read()
                ' inCount counts mapped tags, not inserted rows, and is reported at the end.
                inCount += 1
                ' curproj starts empty, so the first row always opens a project connection.
                If curproj <> inARegs.RetData.GetValue(inProj) Then
                    Try
                        inNetD = Nothing
                    Catch ex As Exception
                    End Try
                    curproj = CType(inARegs.RetData.GetValue(inProj), String)
                    inNetD = New SQL_IF_MOST(myMstrDBConn)
                    inNetD.Proj_Database = curproj
                    ' Rows are ordered by project, so each project's old mapping records for this
                    ' controller are deleted once, before its first insert. The _1 to _4 device
                    ' names also hold the clock records, so a rebuild replaces everything an
                    ' earlier build wrote, and no other PACS controller's devices.
                    inNetD.SQLString = "Delete from RemoteDeviceMapping where RmtDeviceName in ('Field01_1', 'Field01_2', 'Field01_3', 'Field01_4')".Replace("Field01", FCN_SqlText(PLCName))
                    If Not inNetD.RunSQL(strStatus) Then Throw New ArgumentException("Error removing PACs Device from " & curproj & "." & vbCr & "Err: " & strStatus)

                End If
                ' The source space is the leading digit of the first six characters of RegAddress:
                ' 100017 gives 1, and 400123 F gives 4.
                inLocalAddr = CType(inARegs.RetData.GetValue(inReg).ToString.Substring(0, 6), Integer)
                inIOType = inLocalAddr \ 100000
                inNumberRegs = 1
                ' For spaces 0 and 1, flag R writes a coil; otherwise space 0 reads a coil and
                ' space 1 reads an input status. For register spaces, flag R writes a register,
                ' using the swapped float write for floats. Otherwise space 3 reads an input
                ' register and other spaces read a holding register, with float variants taking
                ' two registers.
                If inIOType < 2 Then
                    If inARegs.RetData.GetValue(inRW) = "R" Then
                        inFC = FC_WriteCoil
                    ElseIf inIOType = 0 Then
                        inFC = FC_ReadCoil
                    Else
                        inFC = FC_ReadIS
                    End If
                Else
                    If inARegs.RetData.GetValue(inRW) = "R" Then
                        If inARegs.RetData.GetValue(inReg).ToString.EndsWith("F") Then
                            inFC = FC_WriteHRFltSwap
                        Else
                            inFC = FC_WriteReg
                        End If
                        ' NumberRegs is 2 for floats and for every register row flagged R, and 1
                        ' otherwise.
                        inNumberRegs = 2
                    Else
                        If inARegs.RetData.GetValue(inReg).ToString.EndsWith("F") Then
                            If inIOType = 3 Then
                                inFC = FC_ReadIRFltSwap
                            Else
                                inFC = FC_ReadHRFltSwap
                            End If
                            inNumberRegs = 2
                        Else
                            If inIOType = 3 Then
                                inFC = FC_ReadIR
                            Else
                                inFC = FC_ReadHR
                            End If
                        End If
                    End If

                End If
                ' The remote address is the target address plus an offset chosen by the function
                ' code: 100000 for input status reads, 400000 for the holding register family,
                ' 300000 for input register reads, and none for coils. Target address 25 read as a
                ' holding register gives 400025.
                Rnum = CType(inARegs.RetData.GetValue(inAddr), Integer)
                Select Case inFC
                    Case FC_ReadIS
                        Rnum += 100000
                    Case FC_ReadHR, FC_WriteReg, FC_ReadHRFlt, FC_WriteHRFlt, FC_ReadHRFltSwap, FC_WriteHRFltSwap
                        Rnum += 400000
                    Case FC_ReadIR, FC_ReadIRFlt, FC_ReadIRFltSwap
                        Rnum += 300000
                End Select

                ' Reset for each tag, so the closing message reports the device count of the last
                ' tag processed.
                inDeviceCount = 0
                ' Each non-empty IP slot n gets node NodeNo + n - 1, and only slot 1 is active;
                ' NodeNo 5 gives nodes 5 to 8.
                For inDeviceNo As Integer = 1 To 4
                    strIPaddr = ""
                    Select Case inDeviceNo
                        Case 1
                            strIPaddr = myPACs(inPACSIndex).IP1.Trim
                            inDevNode = inNodeNo
                            strActive = "Y"
                        Case 2
                            strIPaddr = myPACs(inPACSIndex).IP2.Trim
                            inDevNode = inNodeNo + 1
                            strActive = "N"
                        Case 3
                            strIPaddr = myPACs(inPACSIndex).IP3.Trim
                            inDevNode = inNodeNo + 2
                            strActive = "N"
                        Case 4
                            strIPaddr = myPACs(inPACSIndex).IP4.Trim
                            inDevNode = inNodeNo + 3
                            strActive = "N"
                    End Select

                    If Not strIPaddr = "" Then
                        ' FCN_VerifyIPAddress fills inIPNumeric.iu32, and inIPNumeric.i32 is what
                        ' goes into RemoteIP. A bad IP shows a message and ends the build, keeping
                        ' the records already written.
                        If Not FCN_VerifyIPAddress(strIPaddr, strIP, inIPNumeric.iu32, strStatus) Then
                            MessageBox.Show("Error converting IP Address. Err: " & strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                        inDeviceCount += 1
                        strIP = "Insert into RemoteDeviceMapping (PLC, RmtDeviceName, AXEPortNo, RemoteDevNode, RemoteIP, " & _
            "RemoteSocket, ResponseTimeOut, FunctionCode, LocalRegSpace, LocalRegAddr, RemoteRegAddr, ScanRate, " & _
            "NumberRegs, Point_ID, CommandDelay, PackMethod, RemoteDevNode_BU, RemoteIP_BU, Active)  Values ('Field01','Field02','Field03','Field04'" & _
            ",'Field05','Field06','Field07','Field08','Field09','Field10','Field11','Field12','Field13','Field14','" & _
            "Field15','Field16','Field17','Field18','Field19')"

                        ' PLC holds the row's source controller. LocalRegSpace and LocalRegAddr
                        ' hold the source space and six-digit address, and RemoteRegAddr holds the
                        ' offset target address.
                        strIP = strIP.Replace("Field01", FCN_SqlText(CType(inARegs.RetData.GetValue(inAXE), String)))
                        strIP = strIP.Replace("Field02", FCN_SqlText(PLCName & "_" & inDeviceNo.ToString))
                        strIP = strIP.Replace("Field03", PN_LanTCP)
                        strIP = strIP.Replace("Field04", inDevNode.ToString)
                        strIP = strIP.Replace("Field05", inIPNumeric.i32.ToString)
                        strIP = strIP.Replace("Field06", RD_Socket)
                        strIP = strIP.Replace("Field07", RD_Timeout)
                        strIP = strIP.Replace("Field08", inFC)
                        strIP = strIP.Replace("Field09", inIOType.ToString)
                        strIP = strIP.Replace("Field10", inLocalAddr.ToString)
                        strIP = strIP.Replace("Field11", Rnum.ToString)
                        strIP = strIP.Replace("Field12", inRate)
                        strIP = strIP.Replace("Field13", inNumberRegs.ToString)
                        strIP = strIP.Replace("Field14", FCN_SqlText(CType(inARegs.RetData.GetValue(inTagname), String)))
                        strIP = strIP.Replace("Field15", RD_Delay)
                        strIP = strIP.Replace("Field16", RD_Pack)
                        strIP = strIP.Replace("Field17", "0")
                        strIP = strIP.Replace("Field18", "0")
                        strIP = strIP.Replace("Field19", strActive)
                        inNetD.SQLString = strIP
                        If Not inNetD.RunSQL(strStatus) Then Throw New ArgumentException("Error removing PACs Device from " & curproj & "." & vbCr & "Err: " & strStatus)

                    End If
                Next


            Loop
            ' DO the AXE data

            Try
                ' Second pass, over each distinct project and controller pair of this target; each
                ' pair gets its own clock rows.
                inARegs.SQLString = "select distinct PACSName, AssocProj, AssocAXE from pacs_data where PACsName like 'Field01'".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
                If Not inARegs.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

                inName = inARegs.RetData.GetOrdinal("PACSName")
                inProj = inARegs.RetData.GetOrdinal("AssocProj")
                inAXE = inARegs.RetData.GetOrdinal("AssocAXE")
            Catch ex As Exception
                LogError("Error retrieving PACS associated controller data for controller " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
                Exit Sub
            End Try

            Dim inAXEName As String
            Dim inIgn As String
            Dim strRStart As String

            Try
                Do While inARegs.RetData.Read()
                    Try
                        inNetD = Nothing
                    Catch ex As Exception
                    End Try
                    curproj = CType(inARegs.RetData.GetValue(inProj), String)
                    inNetD = New SQL_IF_MOST(myMstrDBConn)
                    inNetD.Proj_Database = curproj


                    inAXEName = inARegs.RetData(inAXE).ToString
                    ' Clock add
                    inFC = FC_WriteReg
                    ' Clock rows are single-register writes from the fixed local address 300002.
                    inIOType = 3
                    inLocalAddr = 300002
                    inNumberRegs = 1

                    ' Only the %R start is used here, and it lands in strRStart. If a pair has no
                    ' saved reserved area, strRStart stays empty and CInt raises. That ends the build
                    ' with a logged error.
                    Call ReadAXEInfo(cboPACCtrl.Text, curproj, inAXEName, inIgn, inIgn, strRStart, inIgn)


                    ' Real add
                    For inDeviceNo As Integer = 1 To 4
                        strIPaddr = ""
                        ' The clock target is the %R start plus 400000 plus the slot index. With a
                        ' start of 100, slots 1 to 4 write 400100 to 400103, which is why the %R
                        ' drop handler starts four above the start.
                        Rnum = CInt(strRStart) + 400000
                        Select Case inDeviceNo
                            Case 1
                                strIPaddr = myPACs(inPACSIndex).IP1.Trim
                                inDevNode = inNodeNo
                                strActive = "Y"
                            Case 2
                                strIPaddr = myPACs(inPACSIndex).IP2.Trim
                                Rnum += 1
                                inDevNode = inNodeNo + 1
                                strActive = "N"
                            Case 3
                                strIPaddr = myPACs(inPACSIndex).IP3.Trim
                                Rnum += 2
                                inDevNode = inNodeNo + 2
                                strActive = "N"
                            Case 4
                                strIPaddr = myPACs(inPACSIndex).IP4.Trim
                                Rnum += 3
                                inDevNode = inNodeNo + 3
                                strActive = "N"
                        End Select

                        If Not strIPaddr = "" Then
                            If Not FCN_VerifyIPAddress(strIPaddr, strIP, inIPNumeric.iu32, strStatus) Then
                                MessageBox.Show("Error converting IP Address. Err: " & strStatus, MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                            strIP = "Insert into RemoteDeviceMapping (PLC, RmtDeviceName, AXEPortNo, RemoteDevNode, RemoteIP, " & _
"RemoteSocket, ResponseTimeOut, FunctionCode, LocalRegSpace, LocalRegAddr, RemoteRegAddr, ScanRate, " & _
"NumberRegs, Point_ID, CommandDelay, PackMethod, RemoteDevNode_BU, RemoteIP_BU, Active)  Values ('Field01','Field02','Field03','Field04'" & _
",'Field05','Field06','Field07','Field08','Field09','Field10','Field11','Field12','Field13','Field14','" & _
"Field15','Field16','Field17','Field18','Field19')"

                            strIP = strIP.Replace("Field01", FCN_SqlText(CType(inARegs.RetData.GetValue(inAXE), String)))
                            strIP = strIP.Replace("Field02", FCN_SqlText(PLCName & "_" & inDeviceNo.ToString))
                            strIP = strIP.Replace("Field03", PN_LanTCP)
                            strIP = strIP.Replace("Field04", inDevNode.ToString)
                            strIP = strIP.Replace("Field05", inIPNumeric.i32.ToString)
                            strIP = strIP.Replace("Field06", RD_Socket)
                            strIP = strIP.Replace("Field07", RD_Timeout)
                            strIP = strIP.Replace("Field08", inFC)
                            strIP = strIP.Replace("Field09", inIOType.ToString)
                            strIP = strIP.Replace("Field10", inLocalAddr.ToString)
                            strIP = strIP.Replace("Field11", Rnum.ToString)
                            ' Clock rows use the fixed RD_ScanRate rather than the target's own
                            ' scan rate, and are named after the controller with _CLK appended.
                            strIP = strIP.Replace("Field12", RD_ScanRate)
                            strIP = strIP.Replace("Field13", inNumberRegs.ToString)
                            strIP = strIP.Replace("Field14", FCN_SqlText(inAXEName & "_CLK"))
                            strIP = strIP.Replace("Field15", RD_Delay)
                            strIP = strIP.Replace("Field16", RD_Pack)
                            strIP = strIP.Replace("Field17", "0")
                            strIP = strIP.Replace("Field18", "0")
                            strIP = strIP.Replace("Field19", strActive)
                            inNetD.SQLString = strIP
                            If Not inNetD.RunSQL(strStatus) Then Throw New ArgumentException("Error removing PACs Device from " & curproj & "." & vbCr & "Err: " & strStatus)

                        End If
                    Next
                    ' AXE data done
                Loop
            Catch ex As Exception
                LogError("Error building PACS controller data for controller " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
                Exit Sub
            End Try

            Try
                inARegs = New SQL_IF_MOST(myMstrDBConn)
                inARegs.Database = "MTL_OCPCCMSTR"
                ' Third pass. Ordering by type and address puts the %Q entries first in the import
                ' file, then the %R entries.
                inARegs.SQLString = "Select * from PACS_Data where PACsName like 'Field01' order by Datatype, PACAddress".Replace("Field01", FCN_SqlText(cboPACCtrl.Text))
                If Not inARegs.RunSQL(strStatus) Then Throw New ArgumentException(strStatus)

                inTagname = inARegs.RetData.GetOrdinal("Tagname")
                inReg = inARegs.RetData.GetOrdinal("RegAddress")
                inAddr = inARegs.RetData.GetOrdinal("PACAddress")
                inType = inARegs.RetData.GetOrdinal("DataType")
            Catch ex As Exception
                LogError("Error retrieving PACS register data for controller " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
                Exit Sub
            End Try

            Dim strFile As String
            ' The file name is the target name plus VI_PostFix inside TempFolder. Any older file
            ' is deleted first, and a failed delete is ignored.
            strFile = TempFolder & "\" & cboPACCtrl.Text & VI_PostFix


            Try
                System.IO.File.Delete(strFile)
            Catch

            End Try

            Dim hStream As System.IO.StreamWriter
            Try
                ' If the file cannot be created, the build ends with a logged error; the database
                ' records written above stay in place.
                hStream = System.IO.File.CreateText(strFile)
            Catch ex As Exception
                LogError("Error creating Variable Import file.  Err: " & ex.Message, EventLogEntryType.Error, "", True)
                Exit Sub
            End Try

            ' Each line is name,type,address: floats become REAL on %R, %Q rows become BOOL, and
            ' other %R rows UINT, e.g. Pump1,REAL,%R120.
            hStream.WriteLine("Name,DataType,IOAddress")
            Try

                Do While inARegs.RetData.Read()
                    Rnum = CType(inARegs.RetData.GetValue(inAddr), Integer)
                    strIP = inARegs.RetData.GetValue(inTagname).ToString
                    ' The float test runs before the %Q test, so a float is always written as
                    ' REAL.
                    If inARegs.RetData.GetValue(inReg).ToString.EndsWith("F") Then
                        strIP &= ",REAL,%R" & Rnum.ToString
                    ElseIf inARegs.RetData.GetValue(inType) = "%Q" Then
                        strIP &= ",BOOL,%Q" & Rnum.ToString
                    Else
                        strIP &= ",UINT,%R" & Rnum.ToString
                    End If
                    hStream.WriteLine(strIP)

                Loop
            Catch ex As Exception
                LogError("Error writing Variable Import file.  Err: " & ex.Message, EventLogEntryType.Error, "", True)
                ' The writer is closed on the error path too, so the file is not left open.
                hStream.Close()
                Exit Sub
            End Try
            hStream.Close()
            MessageBox.Show("Created " & inCount.ToString & " Remote Modbus values for " & inDeviceCount.ToString & " device(s)." & vbCr & vbCr & "Variable import data written to " & strFile, _
                            MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            LogError("Created " & inCount.ToString & " Remote Modbus values for " & inDeviceCount.ToString & " device(s) for the " & cboPACCtrl.Text & " PACSystem controller.", EventLogEntryType.Information, "", False)
        Catch ex As Exception
            LogError("Error building PACS controller data for controller " & cboPACCtrl.Text & "." & vbCr & "Err: " & ex.Message, EventLogEntryType.Error, "", True)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the lookup keys project_controller_tag from the first three columns of a target list
    ''' and sorts them, so P1, C2 and Pump1 give P1_C2_Pump1. With an empty list, the array has a
    ''' single element holding Nothing.
    ''' </summary>
    Private Function FCN_MakeSortedArray(ByRef inListView As ListView, ByRef inArray() As String)
        ' Make the search array.
        ReDim inArray(0)
        Dim inScanIndex As Integer
        inScanIndex = inListView.Items.Count
        If inScanIndex > 0 Then
            ReDim inArray(inScanIndex - 1)
            Dim InItem As ListViewItem
            For inScanIndex = 0 To inListView.Items.Count - 1
                InItem = inListView.Items(inScanIndex)
                inArray(inScanIndex) = InItem.Text & "_" & InItem.SubItems(1).Text & "_" & InItem.SubItems(2).Text
                InItem = Nothing
            Next
            Array.Sort(inArray)
        Else
            ReDim inArray(0)
        End If
    End Function

    Private Function FCN_SqlText(ByVal inValue As String) As String
        ' Double the quotes of a value placed inside a quoted SQL literal.
        If inValue Is Nothing Then Return ""
        ' For example, it's becomes it''s, which SQL reads back as it's.
        Return inValue.Replace("'", "''")
    End Function

    Private Function FCN_SqlName(ByVal inValue As String) As String
        ' Double the closing brackets of a value placed inside a bracketed SQL name.
        If inValue Is Nothing Then Return ""
        ' For example, A]B becomes A]]B, so [A]]B] names A]B.
        Return inValue.Replace("]", "]]")
    End Function

    ''' <summary>
    ''' Saves project,controller and the target name for frmMain_Load to restore. Registry errors
    ''' are ignored, so they never stop the form from closing.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            Dim rStr As String = cboProjects.Text & "," & cboControllers.Text
            Registry.CurrentUser.CreateSubKey("Software\CalroTix\OCPCC Workbench\UserParameters").SetValue(regLastProjCtrl, rStr)
            rStr = cboPACCtrl.Text
            Registry.CurrentUser.CreateSubKey("Software\CalroTix\OCPCC Workbench\UserParameters").SetValue(regLastPACs, rStr)
        Catch
        End Try

    End Sub

End Class
