Option Strict Off
Option Explicit On
Public Class frmPACSinfo
	Inherits Form

    ''' <summary>
    ''' Starts at 0, which is chgCancel, until one of the three handlers sets it. The caller reads
    ''' it after the dialog closes.
    ''' </summary>
    Public flgApplyChanges As ChgType

    Public Enum ChgType As Integer
        chgApply = 1
        chgDelete = -1
        chgCancel = 0
    End Enum

    Private Sub frmPACSinfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ToolTip1.SetToolTip(txtNode, "Valid entries are 1 through 254")
        ToolTip1.SetToolTip(txtScanRate, "Valid entries are 1 through 32767")
        ToolTip1.SetToolTip(txtIP1, "Valid entries are in the form 'nnn.nnn.nnn.nnn'")
        ToolTip1.SetToolTip(txtIP2, "Valid entries are in the form 'nnn.nnn.nnn.nnn'")
        ToolTip1.SetToolTip(txtIP3, "Valid entries are in the form 'nnn.nnn.nnn.nnn'")
        ToolTip1.SetToolTip(txtIP4, "Valid entries are in the form 'nnn.nnn.nnn.nnn'")

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click, mnuApply.Click

        Dim intCtr As Integer, inIPNumeric As UInteger, txtBx As TextBox
        Dim errorDesc As String
        Dim str As String

        str = txtName.Text.Trim
        If str = "" Then
            MessageBox.Show("PACs controller name cannot be blank." & vbCr & vbCr & "Click 'Cancel' to exit with no changes.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtName.Focus()
            Exit Sub
        End If

        ' Check for blanks in the name
        If str.IndexOf(" ") > -1 Then
            MessageBox.Show("PACs controller name cannot contain spaces.", MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtName.Focus()
            Exit Sub
        End If

        ' Make sure they entered a node number between 1 and 254.
        str = txtNode.Text.Trim
        errorDesc = ""
        If Not str = "" Then
            If Not IsNumeric(str) Then
                errorDesc = "Node number must be numeric."
            ElseIf CLng(str) <= 0 Or CDbl(str) >= 255 Then
                errorDesc = "Node number must be greater than 0 and less than 255."
            Else
                ' Scan rate is checked only once the node number passes, and its errors also
                ' return focus to txtNode.
                str = txtScanRate.Text.Trim
                If Not IsNumeric(str) Then
                    errorDesc = "Scan rate must be numeric."
                ElseIf CLng(str) <= 0 Or CDbl(str) >= 32768 Then
                    errorDesc = "Scan rate must be greater than 0 and less than 32768."
                End If
            End If
        Else
            errorDesc = "Enter a node number between 1 and 255."
        End If
        If Not errorDesc = "" Then
            MessageBox.Show(errorDesc, "PACS controller", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNode.Focus()
            Exit Sub
        End If

        ' Must have an IP number at least
        str = txtIP1.Text.Trim
        If str = "" Then
            MessageBox.Show("You must enter one IP address.", "PACS controller", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtIP1.Focus()
            Exit Sub
        End If

        ' Make sure they entered a valid address
        For intCtr = 1 To 4
            Select Case intCtr
                Case 1
                    txtBx = txtIP1
                Case 2
                    txtBx = txtIP2
                Case 3
                    txtBx = txtIP3
                Case 4
                    txtBx = txtIP4
            End Select
            If txtBx.Text.Trim.Length > 0 Then
                If Not FCN_VerifyIPAddress(txtBx.Text, str, inIPNumeric, errorDesc) Then
                    ' The same message is shown whatever FCN_VerifyIPAddress reports.
                    MessageBox.Show("The Remote IP Address must be in the form xxx.xxx.xxx.xxx" & vbCr & _
                                        "where each value for xxx must be between 0 and 255.", "PACS controller", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtBx.Focus()
                    Exit Sub
                End If
            End If
        Next intCtr

        flgApplyChanges = ChgType.chgApply
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, mnuCancel.Click

        flgApplyChanges = ChgType.chgCancel
        ' Close ends ShowDialog without disposing the form, so flgApplyChanges stays readable by
        ' the caller, and enables the main window again (Hide leaves it disabled under Mono). With
        ' ControlBox off, the three button handlers are the only way out.
        Me.Close()

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        flgApplyChanges = ChgType.chgDelete
        Me.Close()

    End Sub
End Class
