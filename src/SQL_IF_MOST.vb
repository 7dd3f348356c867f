Option Strict On
Option Explicit On

Imports System
Imports System.Data.SqlDbType
Imports System.Data.SqlClient

Imports Microsoft.Win32

''' <summary>
''' Wraps a SQL Server connection that runs one text command at a time and exposes the result as a
''' forward-only reader. Construction fills in server, user name and password from process-wide
''' defaults. Failing those it uses values cached from an earlier read, and failing those the
''' registry, where the credentials are stored encoded with the computer name as key. RunSQL builds
''' a connection string from the four settings, keeps one open connection per instance while that
''' string is unchanged, and replaces RetData on every call. SetDefaults publishes one instance's
''' settings so instances created later start with them.
''' </summary>
Public Class SQL_IF_MOST

    Private Const m_regUserParams As String = "Software\STandard Automation\JALVEZA Workbench\UserParameters"
    Private Const m_regComputerName As String = "System\CurrentControlSet\Control\ComputerName\ComputerName"

    ''' <summary>
    ''' Proj_Database and MakeProjDBName wrap a project name in these, so "Line2" becomes
    ''' "MTL_Line2_Project".
    ''' </summary>
    Private Const DB_Prefix As String = "MTL_"
    Private Const DB_Postfix As String = "_Project"

    ' module level variables to hold property settings
    Private m_Server As String = ""
    Private m_Username As String = ""
    Private m_Password As String = ""
    Private m_Database As String = ""
    Private m_SQLString As String = ""

    ''' <summary>
    ''' Shared by all instances, so registry reading and decoding happen once per process; a value
    ''' that failed to read or came back empty stays empty and is read again by the next instance.
    ''' </summary>
    Private Shared CPUNameFromRegistry As String = ""
    Private Shared ServerNameFromRegistry As String = ""
    Private Shared UserNameFromRegistry As String = ""
    Private Shared PasswordFromRegistry As String = ""

    ''' <summary>
    ''' Filled by SetDefaults; a non-empty value wins over the registry in every instance built
    ''' afterwards, and FCN_InitVals reads no default_Database.
    ''' </summary>
    Public Shared default_Server As String = ""
    Public Shared default_Username As String = ""
    Public Shared default_Password As String = ""
    Public Shared default_Database As String = ""


    ''' <summary>
    ''' The string m_DBConn was opened with; RunSQL compares against it to decide whether the open
    ''' connection can be reused.
    ''' </summary>
    Private m_ConnStr As String = ""
    Private m_DBConn As SqlClient.SqlConnection
    ''' <summary>
    ''' Reader from the latest successful RunSQL; it stays open until the next RunSQL closes it, and
    ''' is Nothing after a failed execute.
    ''' </summary>
    Public RetData As SqlDataReader

    Public Property ServerName() As String
        Get
            ServerName = m_Server
        End Get
        Set(ByVal Value As String)
            m_Server = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_Username
        End Get
        Set(ByVal Value As String)
            m_Username = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    ' note: either set the Database property with the full database name
    '       or use Proj_Database property to provide the project name and allow
    '       the class to set the database name appropriately
    Public Property Database() As String
        Get
            Database = m_Database
        End Get
        Set(ByVal Value As String)
            m_Database = Value
        End Set
    End Property

    Public WriteOnly Property Proj_Database() As String
        Set(ByVal Value As String)
            m_Database = DB_Prefix & Value & DB_Postfix
        End Set
    End Property

    Public Property SQLString() As String
        Get
            SQLString = m_SQLString
        End Get
        Set(ByVal Value As String)
            m_SQLString = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Call FCN_InitVals()

    End Sub

    ''' <summary>
    ''' Copies server, database and credentials but not SQLString or the connection, so the copy
    ''' opens its own connection on its first RunSQL; Nothing gives the same setup as the
    ''' parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal inSQLIF As SQL_IF_MOST)

        If Not inSQLIF Is Nothing Then
            Database = inSQLIF.Database
            Password = inSQLIF.Password
            ServerName = inSQLIF.ServerName
            UserName = inSQLIF.UserName
        Else
            Call FCN_InitVals()
        End If
    End Sub

    Public Function RunSQL(ByRef retError As String) As Boolean
        Dim DBCmd As SqlClient.SqlCommand

        RunSQL = False

        retError = ""
        If m_Database = "" Then
            retError = "Value for database property is not set."
            Exit Function
        End If

        If m_SQLString = "" Then
            retError = "Value for SQL String is not set."
            Exit Function
        End If

        Dim connStr As String = "server=" & m_Server & ";uid=" & m_Username & ";pwd=" & m_Password & ";database=" & m_Database
        If m_ConnStr <> connStr Then
            ' Another server, login or database: the next statement opens a new connection.
            If Not m_DBConn Is Nothing Then m_DBConn.Close()
            m_DBConn = Nothing
            ' Stored before opening, so after a failed open the strings still match, m_DBConn is
            ' Nothing, and the next call simply tries again.
            m_ConnStr = connStr
        End If

        If m_DBConn Is Nothing Then
            Try
                m_DBConn = New SqlClient.SqlConnection
                m_DBConn.ConnectionString = m_ConnStr
                m_DBConn.Open()
            Catch ex As Exception
                m_DBConn = Nothing
                retError = "Error establishing connection to database.  Err: " & ex.Message
                LogError(retError, EventLogEntryType.Error, , False)
                Exit Function
            End Try
        End If

        ' The previous reader has to be closed first because a SqlConnection without multiple
        ' active result sets allows only one open reader; the inner Catch also absorbs the
        ' NullReferenceException when RetData is still Nothing.
        Try
            Try
                RetData.Close()
            Catch
            End Try

            RetData = Nothing
        Catch
        End Try

        Try
            DBCmd = New SqlClient.SqlCommand
            DBCmd.Connection = m_DBConn
            DBCmd.CommandText = m_SQLString
            RetData = DBCmd.ExecuteReader
        Catch ex As Exception
            retError = "Error attempting to read data from database.  Err: " & ex.Message
            LogError(retError, EventLogEntryType.Error, , False)
            Exit Function
        End Try

        retError = ""
        RunSQL = True

    End Function

    ''' <summary>
    ''' Copies this instance's four settings into the shared defaults for instances created
    ''' afterwards; existing instances keep their own values.
    ''' </summary>
    Public Function SetDefaults() As Object
        default_Server = m_Server
        default_Username = m_Username
        default_Password = m_Password
        default_Database = m_Database
    End Function

    Private Function FCN_InitVals() As Object
        Dim myCr As String

        ' The computer name serves both as the fallback server name and as the key for decoding
        ' the stored credentials.
        If CPUNameFromRegistry = "" Then
            Try
                CPUNameFromRegistry = Registry.LocalMachine.OpenSubKey(m_regComputerName, False).GetValue("ComputerName").ToString
            Catch ex As Exception
                CPUNameFromRegistry = ""
            End Try
        End If

        If default_Server <> "" Then
            m_Server = default_Server
        Else
            If ServerNameFromRegistry = "" Then
                Try
                    ' A missing value yields "" rather than an exception, so the fallback runs
                    ' only when the key cannot be opened and GetValue is called on Nothing.
                    m_Server = Registry.CurrentUser.OpenSubKey(m_regUserParams, False).GetValue("DatabaseConnection", "").ToString
                    ServerNameFromRegistry = m_Server
                Catch ex As Exception
                    If CPUNameFromRegistry <> "" Then
                        Try
                            ' Computer name plus a fixed named-instance suffix; it is not cached,
                            ' so each new instance repeats the failing registry read.
                            m_Server = CPUNameFromRegistry & "\JALVEZA"
                        Catch ex1 As Exception
                            m_Server = ""
                        End Try
                    End If
                End Try
            Else
                m_Server = ServerNameFromRegistry
            End If
        End If

        If default_Username <> "" Then
            m_Username = default_Username
        Else
            If UserNameFromRegistry = "" Then
                Try
                    ' With no default given, a missing value returns Nothing and ToString throws,
                    ' which the Catch turns into an empty user name.
                    myCr = Registry.CurrentUser.OpenSubKey(m_regUserParams, False).GetValue("CPU").ToString
                    If DeCrypt_Password(myCr, m_Username, CPUNameFromRegistry) = False Then
                        m_Username = ""
                    End If
                    UserNameFromRegistry = m_Username
                Catch ex As Exception
                    m_Username = ""
                End Try

            Else
                m_Username = UserNameFromRegistry
            End If
        End If

        If default_Password <> "" Then
            m_Password = default_Password
        Else
            If PasswordFromRegistry = "" Then
                Try
                    myCr = Registry.CurrentUser.OpenSubKey(m_regUserParams, False).GetValue("Memory").ToString
                    If DeCrypt_Password(myCr, m_Password, CPUNameFromRegistry) = False Then
                        m_Password = ""
                    End If
                    PasswordFromRegistry = m_Password
                Catch ex As Exception
                    m_Password = ""
                End Try

            Else
                m_Password = PasswordFromRegistry
            End If
        End If

    End Function

    ' Decrypt a string of characters
    ' Form of Encrypt String: |CheckSum(2)|ENCRYPTED|ENCRYPTED|ENCRYPTED|...
    Private Function DeCrypt_Password(ByVal EnCryptVal As String, ByRef Password As String, ByVal inKey As String) As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim RevEncrypt As String = ""
        Dim Index As Integer
        Dim NumArr() As Integer
        Dim RevKey As String = ""
        Dim myStr As String

        ' string is reversed by VB when written to registry;
        ' reverse it back so we can process it correctly
        If (Len(EnCryptVal) Mod 2) = 0 Then
            For X = Len(EnCryptVal) To 1 Step -1
                RevEncrypt &= Mid$(EnCryptVal, X, 1)
            Next X
        Else
            RevEncrypt = EnCryptVal
        End If

        ' similarly, have to reverse string for key value
        myStr = inKey
        For X = Len(myStr) To 1 Step -1
            RevKey &= Mid$(myStr, X, 1)
        Next X

        Password = ""
        ReDim NumArr((Len(EnCryptVal) - 2))
        Y = 1
        ' Start of the decoded part: first character code minus first key code plus 2; with codes
        ' 70 and 66 it is 6, so characters 2 to 5 are skipped and decoding runs from 6 to the
        ' second-to-last character.
        Index = ((Asc(Mid$(RevEncrypt, 1, 1)) - Asc(Mid$(RevKey, 1, 1))) + 2)

        For X = Index To Len(EnCryptVal) - 1
            ' Each output character is its stored code minus the code of the matching key
            ' character, the key cycling from its start; a negative result wraps by 256, so 40 −
            ' 100 = −60 becomes 196.
            NumArr(X - 1) = (Asc(Mid$(RevEncrypt, X, 1)) - Asc(Mid$(RevKey, Y, 1)))
            If NumArr(X - 1) < 0 Then NumArr(X - 1) = NumArr(X - 1) + 256
            Password &= Chr(NumArr(X - 1))
            Y += 1
            If Y > Len(RevKey) Then Y = 1
        Next X

        ' Reached whenever the loop completes; input that indexes outside the string or array
        ' throws instead, and the caller's Catch clears the value.
        DeCrypt_Password = True

    End Function

    ''' <summary>
    ''' Gives the name Proj_Database would store, without changing this instance's Database.
    ''' </summary>
    Public Function MakeProjDBName(ByVal ProjName As String) As String
        MakeProjDBName = DB_Prefix & ProjName & DB_Postfix
    End Function

End Class
