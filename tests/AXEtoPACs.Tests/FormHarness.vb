Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens frmMain as the program does, against the SQL Server stand-in on a free port with a fresh
''' copy of the sample databases, and answers the dialogs it opens.
''' </summary>
Public Class FormHarness
    Implements IDisposable

    Public Form As frmMain
    Public ReadOnly DataFolder As String
    Private ReadOnly listener As Net.Sockets.TcpListener

    Public Sub New()
        DataFolder = Path.Combine(Path.GetTempPath(), "axe_" & Guid.NewGuid.ToString("N"))
        listener = SqlServerStandIn.TdsServer.Start(DataFolder, 0)
        SQL_IF_MOST.default_Server = "127.0.0.1," & CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        SQL_IF_MOST.default_Username = "sa"
        SQL_IF_MOST.default_Password = "any"
        Registry.CurrentUser.DeleteSubKeyTree("Software\CalroTix", False)
        Reopen()
    End Sub

    ''' <summary>Starts the program again, as a user does, on the same databases.</summary>
    Public Sub Reopen()
        If Form IsNot Nothing Then Form.Dispose()
        Form = New frmMain
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Raises a control's event as a user's action does, through its protected On... method.</summary>
    Public Shared Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal args As EventArgs)
        target.GetType.GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType}, Nothing).Invoke(target, {args})
    End Sub

    Public Function Rows(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray
    End Function

    ''' <summary>Runs a query on a database of the stand-in and returns its rows as text, columns joined by "|".</summary>
    Public Function Query(ByVal database As String, ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using conn As New Data.SqlClient.SqlConnection("server=" & SQL_IF_MOST.default_Server & ";uid=sa;pwd=any;database=" & database)
            conn.Open()
            Using rd = New Data.SqlClient.SqlCommand(sql, conn).ExecuteReader()
                Do While rd.Read()
                    Dim values(rd.FieldCount - 1) As Object
                    rd.GetValues(values)
                    rows.Add(String.Join("|", values))
                Loop
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>Runs an action and answers, in turn, each modal dialog it opens (OK once the answers run out); returns the message boxes' texts.</summary>
    Public Shared Function Answering(ByVal action As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim messages As New List(Of String)
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim seen As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dlg As Form In Application.OpenForms.Cast(Of Form).ToList
                    If Not dlg.Modal OrElse Not dlg.Visible OrElse seen.Contains(dlg) Then Continue For
                    seen.Add(dlg)
                    Dim text = dlg.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then messages.Add(CStr(text.GetValue(dlg)))
                    Dim answer As Action(Of Form) = If(pending.Count > 0, pending.Dequeue(), Press(DialogResult.OK))
                    dlg.BeginInvoke(Sub() answer(dlg))
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Assert.Empty(pending)
        Return messages
    End Function

    ''' <summary>Answers a message box as its button for this result does.</summary>
    Public Shared Function Press(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(dlg) dlg.DialogResult = result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        listener.Stop()
        SQL_IF_MOST.default_Server = ""
    End Sub
End Class
