Option Strict On
Option Explicit On 

Imports System
Imports System.Math
Imports System.Data.SqlDbType
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices


''' <summary>
''' Collects general helpers: event-log messages with an optional message box, command-line
''' splitting, IPv4 validation, tokenising, strict integer checks and binary search over a sorted
''' string array. FCN_VerifyIPAddress is built on FCN_Token and FCN_CheckNumeric. It returns its
''' numeric form through the myIntConversions overlay, which reinterprets a 64-bit total as an
''' unsigned 32-bit value. LogError keeps module-level state, so the event source is set up on the
''' first call only and logging stops for good after any exception inside it.
''' </summary>
Module UtilityModule

    Private logEvents As Boolean = True
    ''' <summary>
    ''' Cleared after the first call, so the source name chosen then is used by every later call
    ''' that passes no AppName.
    ''' </summary>
    Private firstPass As Boolean = True
    Private lclAppName As String = ""
    Private evtLog As New System.Diagnostics.EventLog

    Public Sub LogError(ByVal ErrorString As String,
                         Optional ByVal ErrType As EventLogEntryType = EventLogEntryType.Information,
                         Optional ByVal AppName As String = "",
                         Optional ByVal ShowMsgBox As Boolean = False)
        Try
            If firstPass Then
                evtLog = New System.Diagnostics.EventLog()
                If AppName <> "" Then
                    lclAppName = AppName
                Else
                    lclAppName = "WB_Utils"
                End If
                Try
                    ' Creating the source throws if it already exists or rights are lacking; both
                    ' cases are ignored and writing is attempted anyway.
                    EventLog.CreateEventSource(lclAppName, "JALVEZA")
                Catch
                End Try
                firstPass = False
            End If

            If logEvents Then
                If AppName.Trim() <> "" Then
                    ' A later call's AppName is written under directly, although only the first
                    ' call's name was registered above.
                    EventLog.WriteEntry(AppName, ErrorString, ErrType)
                Else
                    EventLog.WriteEntry(lclAppName, ErrorString, ErrType)
                End If
                evtLog.Close()
            End If

            If ShowMsgBox Then
                Dim lclMsgBoxType As MessageBoxIcon
                Select Case ErrType
                    Case EventLogEntryType.Error
                        lclMsgBoxType = MessageBoxIcon.Error
                    Case EventLogEntryType.Information
                        lclMsgBoxType = MessageBoxIcon.Information
                    Case EventLogEntryType.Warning
                        lclMsgBoxType = MessageBoxIcon.Exclamation
                    Case Else
                        lclMsgBoxType = MessageBoxIcon.Exclamation
                End Select
                MessageBox.Show(ErrorString, "", MessageBoxButtons.OK, lclMsgBoxType)
            End If

        Catch ex As Exception
            ' Any exception, including one from the message box, turns event logging off for the
            ' rest of the process; a failure while writing also skips this call's message box.
            logEvents = False
        End Try

    End Sub

    Public Sub ParseCommandLine(ByRef args() As String, Optional ByVal Delim As Char = ","c)
        Dim cmdLineStr As String
        ' Command() returns the arguments after the program name as one string; nothing is
        ' trimmed, so "a, b,,c" gives "a", " b", "" and "c".
        cmdLineStr = Command()
        If cmdLineStr.Length > 0 Then
            Dim delimList() As Char = {Delim}
            args = cmdLineStr.Split(delimList)
        Else
            ' Nothing rather than an empty array, so callers must test for Nothing before
            ' indexing.
            args = Nothing
        End If
    End Sub

    Public Function FCN_VerifyIPAddress(ByVal inIPString As String,
                                        ByRef outIPString As String,
                                        ByRef outIPNumeric As UInt32,
                                        ByRef errMsg As String) As Boolean

        ' converts IP string into string and numeric form
        ' returns True if the input string contained a valid IPAddress
        ' otherwise, returns False and errMsg

        ' if a 32-bit value is supplied, it is converted as follows:
        '
        '       10.0.0.1    --> String: 010.000.000.001   Value: 167772161

        Dim SubStr As String
        Dim IPString As String
        Dim X As Integer
        Dim IPNumeric(4) As Long
        Dim myIPAddress As String

        ' Assume the worst:
        FCN_VerifyIPAddress = False
        outIPString = ""

        IPString = inIPString

        For X = 1 To 4
            ' Index 0 is unused; −1 marks an octet that did not parse, so the range check below
            ' rejects it.
            IPNumeric(X) = -1
        Next

        ' Three tokens are taken and the remainder is the fourth octet, so "10.0.1" leaves "" and
        ' "1.2.3.4.5" leaves "4.5"; both fail the numeric test.
        For X = 1 To 3
            SubStr = FCN_Token(IPString, ".")
            ' length check to limit conversion of enormous numbers
            If Len(SubStr) <= 3 AndAlso FCN_CheckNumeric(SubStr, False) Then
                IPNumeric(X) = CLng(SubStr)
            End If
        Next

        If Len(Trim$(IPString)) <= 3 AndAlso FCN_CheckNumeric(IPString, False) Then
            IPNumeric(4) = CInt(IPString)
        End If

        myIPAddress = ""

        Dim myIntConv As myIntConversions

        myIntConv.i64 = 0

        For X = 1 To 4
            If IPNumeric(X) < 0 Or IPNumeric(X) > 255 Then
                errMsg = "The Remote IP Address must be in the form xxx.xxx.xxx.xxx" & vbCr & "where each value for xxx must be between 0 and 255."
                Exit Function
            Else
                myIPAddress &= IPNumeric(X).ToString.PadLeft(3, "0"c)
                If X <> 4 Then
                    myIPAddress &= "."
                End If
                myIntConv.i64 = myIntConv.i64 * 256 + IPNumeric(X)
            End If
        Next
        outIPString = myIPAddress
        ' On a little-endian platform iu32 reads the low four bytes of i64, which hold the whole
        ' total since it cannot exceed 4294967295.
        outIPNumeric = myIntConv.iu32
        errMsg = ""
        FCN_VerifyIPAddress = True

    End Function

    ''' <summary>
    ''' Maps one hex digit to its value; any other non-digit makes CInt throw.
    ''' </summary>
    Private Function FCN_CvHx(ByVal MyChar As String) As Integer
        Select Case UCase$(MyChar)
            Case "F"
                Return 15
            Case "E"
                Return 14
            Case "D"
                Return 13
            Case "C"
                Return 12
            Case "B"
                Return 11
            Case "A"
                Return 10
            Case Else
                Return CInt(MyChar)
        End Select
    End Function

    Public Function FCN_Token(ByRef inString As String, ByVal search As String) As String
        Dim pos As Integer

        If inString.Length = 0 Then
            Return (inString)
        End If

        pos = inString.IndexOf(search)

        If pos >= 0 Then
            FCN_Token = inString.Substring(0, pos)
            inString = inString.Substring(pos + 1)
        Else
            FCN_Token = inString
            inString = ""
        End If

    End Function

    ''' <summary>
    ''' "-12" passes only when AllowNegative is True; "1.5", "1,000" and blank input fail. Length is
    ''' not limited, so a passing string can still overflow a later conversion.
    ''' </summary>
    Public Function FCN_CheckNumeric(ByVal inNumber As String,
                                     Optional ByVal AllowNegative As Boolean = True) As Boolean
        ' checks the string 'inNumber' for being a STRICT integer value
        ' returns True if string 'inNumber' contains only digits
        ' otherwise, returns false
        ' (only difference from VB's IsNumeric is that this will NOT allow embedded leading commas or decimal points

        Dim myResult As Boolean = False
        Dim X As Long
        Dim mySubStr As String
        ' strip leading/trailing spaces
        Dim ChkStr As String = Trim$(inNumber)

        If Len(ChkStr) > 0 Then ' must have something, right?
            For X = 1 To Len(ChkStr)
                mySubStr = Mid$(ChkStr, CInt(X), 1)
                Select Case mySubStr
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        ' ok; nothing else to do

                    Case "-"
                        If AllowNegative AndAlso X = 1 Then
                            ' this is a valid negative number; once only and first char only
                        Else
                            ' otherwise, invalid 
                            Exit Function
                        End If
                    Case Else
                        Exit Function
                End Select
            Next
            myResult = True
        End If

        Return myResult

    End Function

    ''' <summary>
    ''' Binary search, so inArr must be sorted by String.Compare's culture- and case-sensitive
    ''' order, ascending, or descending when inverseOrder is True; Start 1 skips element 0 and any
    ''' value other than 0 or 1 returns −1.
    ''' </summary>
    Public Function FCN_SearchStringArray(ByVal inArr() As String,
                                               ByVal SearchStr As String,
                                               Optional ByVal Start As Integer = 0,
                                               Optional ByVal inverseOrder As Boolean = False) As Integer
        ' search inArr for searchstr
        ' if found, return index; otherwise, return -1

        Dim compareResult As Long
        Dim Low As Long

        ' initialize search results to "not found"
        FCN_SearchStringArray = -1

        Select Case Start
            Case 0
                Low = 0
            Case 1
                Low = 1
            Case Else
                Exit Function
        End Select

        Dim High As Long = inArr.GetUpperBound(0)

        If High >= Low Then
            Do
                ' With {"A","C","E"} and "E": Midpoint 1 compares less so Low becomes 2, then
                ' Midpoint 2 matches and 2 is returned.
                Dim Midpoint As Long = (Low + High) \ 2

                compareResult = String.Compare(inArr(CInt(Midpoint)), SearchStr)
                If compareResult = 0L Then
                    FCN_SearchStringArray = CInt(Midpoint)
                    Exit Do
                ElseIf compareResult = -1 Xor inverseOrder Then      ' less than
                    Low = Midpoint + 1
                Else
                    High = Midpoint - 1
                End If

            Loop While Low <= High
        Else
            ' empty array
        End If
    End Function

    ''' <summary>
    ''' All fields start at offset 0, so writing one and reading another reinterprets the same bytes
    ''' without conversion or overflow checks.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Public Structure myIntConversions
        <FieldOffset(0)> Public i64 As Long
        <FieldOffset(0)> Public iu32 As UInt32
        <FieldOffset(0)> Public i32 As Integer
    End Structure

End Module
