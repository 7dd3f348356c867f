Option Strict On
Option Explicit On

Imports System
Imports System.Math
Imports System.Data.SqlDbType
Imports System.Data.SqlClient


Imports Microsoft.Win32


''' <summary>
''' Holds the shared read-only settings used by the rest of the program. These are registry key
''' paths and value names for user parameters and file locations, the names of the database tables
''' that hold controller definitions, associated items and data, and Modbus function codes and port
''' numbers. It also holds default communication values, the pieces of generated device and
''' import-file names, and the allowed range for a resource number. Every value is a string except
''' the two range bounds, so callers compare or join them as text.
''' </summary>
Module MiscConstants

    Public Const MsgBoxTitle As String = "PACS Controller"

    ''' <summary>
    ''' Same path as the private copy in SQL_IF_MOST, so a change here has to be made there too for
    ''' both to read the same key.
    ''' </summary>
    Public Const regUserParams As String = "Software\STandard Automation\JALVEZA Workbench\UserParameters"
    Public Const regComputerName As String = "System\CurrentControlSet\Control\ComputerName\ComputerName"
    Public Const regFileLocs As String = "Software\Standard Automation\JALVEZA Workbench\FileLocations"
    Public Const regInstallLoc As String = "Installation"
    Public Const regDBLoc As String = "DefDatabases"
    Public Const regDocsLoc As String = "Documentation"
    Public Const regReportLoc As String = "Reports"
    Public Const regTempLoc As String = "Temp"
    Public Const regProjLoc As String = "Projects"
    Public Const regDwgTemplateLoc As String = "DrawingTemplates"
    Public Const regCompilerLoc As String = "Compiler"
    Public Const regISaGRAFloc As String = "ISaGRAF"
    Public Const regUtilities As String = "Utilities"
    Public Const regBackupsLoc As String = "Backups"
    Public Const regLastProjCtrl As String = "AXE_to_PACS_Proj_Ctrl"

    Public Const regLastPACs As String = "PACS_Ctrl"
    Public Const PACS_Def_Table As String = "PACS_Ctrl_Def"
    Public Const PACS_AXE_Table As String = "PACS_Assoc_AXEs"
    Public Const PACS_Data_Table As String = "PACS_Data"

    'Modbus Protocol Constants: 
    Public Const FC_ReadCoil As String = "1"
    Public Const FC_ReadIS As String = "2"
    Public Const FC_ReadHR As String = "3"
    Public Const FC_ReadIR As String = "4"
    Public Const FC_WriteCoil As String = "15"
    Public Const FC_WriteReg As String = "16"
    ''' <summary>
    ''' Codes 35 and above are outside the six standard Modbus codes before them; each Swap variant
    ''' is the plain float code plus 32 (35→67, 36→68, 48→80).
    ''' </summary>
    Public Const FC_ReadHRFlt As String = "35"
    Public Const FC_ReadIRFlt As String = "36"
    Public Const FC_WriteHRFlt As String = "48"
    Public Const FC_ReadHRFltSwap As String = "67"
    Public Const FC_ReadIRFltSwap As String = "68"
    Public Const FC_WriteHRFltSwap As String = "80"

    ' *** do NOT Change ***
    Public Const PN_LanSerial1 As String = "129"    ' Serial1 on network interface
    Public Const PN_LanSerial2 As String = "130"    ' Serial2 on network interface
    Public Const PN_LanSerialBoth As String = "131" ' serial 1 and 2 on network interface
    Public Const PN_LanUDP As String = "132"        ' LanUDP
    Public Const PN_LanTCP As String = "133"        ' LanTCP
    Public Const PN_LanTCPCRC As String = "134"     ' LanTCP with CRC (RTU over TCP)

    ''' <summary>
    ''' 502 is the registered Modbus TCP port; the other defaults are likewise kept as text.
    ''' </summary>
    Public Const RD_Socket As String = "502"
    Public Const RD_Timeout As String = "255"
    Public Const RD_ScanRate As String = "5"
    Public Const RD_Delay As String = "0"
    Public Const RD_Pack As String = "0"

    Public Const DevNamePre As String = "AutoPAC_"
    Public Const VI_PostFix As String = "_VariableImport.csv"

    ''' <summary>
    ''' 32000 stays below Short's maximum of 32767, so any value in range fits a signed 16-bit
    ''' register.
    ''' </summary>
    Public Const PACS_Res_MinVal As Integer = 1
    Public Const PACS_Res_MaxVal As Integer = 32000

End Module
