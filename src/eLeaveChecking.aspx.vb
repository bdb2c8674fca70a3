' Holds the per-request state of a leave-checking web page: an ADODB connection and commands,
' connection settings, a DataSet and DataView, and several sets of integer positions for the
' columns of different grids and views. It also holds remaining-balance counters and flags for
' each leave category. It implements IRequiresSessionState, so ASP.NET gives it read-write session
' access. A new page instance is built for each request, so these fields start fresh every time.
Imports System.Data.SqlClient

Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports ADODB

Imports System.Math
Imports System.Net.Mail

Partial Public Class eLeaveChecking
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblEmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnChangePass As Global.System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' The connection object is created with the page instance but not opened. Each request gets
    ''' its own unopened connection.
    ''' </summary>
    Dim dbConn As ADODB.Connection = New ADODB.Connection

    ''' <summary>
    ''' Dim at class level makes these fields Private. The strings start as Nothing until they are
    ''' assigned.
    ''' </summary>
    Dim gServer, gServerName, gDatabaseName As String
    Dim empCode As String
    Dim gConnectstr As String

    ' ** Biocode MAPPING - Leave Filter  -start
    Dim gbnFIcon As Integer = 0

    ''' <summary>
    ''' Positions 1 to 28 run on without gaps from gbnFIcon at 0. Inserting a column in the middle
    ''' means renumbering every field after it.
    ''' </summary>
    Dim glblDateFiled As Integer = 1
    Dim glblEmpFullName As Integer = 2
    Dim glblDays As Integer = 3
    Dim glblDeduction As Integer = 4
    Dim glblStatus As Integer = 5

    Dim gDateFiled As Integer = 6
    Dim gEmpCode As Integer = 7
    Dim gEmpFullName As Integer = 8

    Dim gLate As Integer = 9
    Dim gDays As Integer = 10
    Dim gDeduction As Integer = 11

    Dim gAuth As Integer = 12
    Dim gDedn As Integer = 13
    Dim gSent As Integer = 14
    Dim gCancelled As Integer = 15
    Dim gCP As Integer = 16

    Dim gRowID As Integer = 17
    Dim gOfficerCode As Integer = 18
    Dim gApprovingOfficer As Integer = 19
    Dim gApprove As Integer = 20
    Dim gApprove2 As Integer = 21
    Dim gOfficer2 As Integer = 22
    Dim gAuthorize As Integer = 23

    Dim gHRStatus As Integer = 24
    Dim gHRStatusCode As Integer = 25

    Dim gLeaveCode As Integer = 26
    Dim gCompCode As Integer = 27
    Dim gBiocode As Integer = 28
    '** Biocode MAPPING - Leave Filter  -end

    Dim dsData As New DataSet
    Dim dv As New DataView

    ''' <summary>
    ''' These commands stay Nothing until they are built, so any use before that fails with a null
    ''' reference.
    ''' </summary>
    Dim mcommChgStat As ADODB.Command
    Dim mcommHRAnalysis_Update As ADODB.Command
    ' Main Grid 
    Dim MainDetails As New ArrayList
    ''' <summary>
    ''' Starts at Date.MinValue (Nothing) until set.
    ''' </summary>
    Dim chkdate As Date

    Dim xDays As Double
    '** Biocode MAPPING - Leave Filter - Form  -end

    ' Start applied code
    Private LeaveTypesUsingTime As New List(Of String)()

    ''' <summary>
    ''' The _A positions run 1 to 12 with no zero entry, so position 0 is left for whatever comes
    ''' before them.
    ''' </summary>
    Private Const mintDate_A As Integer = 1
    Private Const mintAuth_A As Integer = 2
    Private Const mintLeaveType_A As Integer = 3
    Private Const mintReason_A As Integer = 4
    Private Const mintTime_A As Integer = 5
    Private Const mintDeduct_A As Integer = 6
    Private Const mintApprove1_A As Integer = 7
    Private Const mintRowID_A As Integer = 8
    Private Const mintEmpCode_A As Integer = 9

    Private Const mintRemark1_A As Integer = 10
    Private Const mintRemark2_A As Integer = 11
    Private Const mintRemark3_A As Integer = 12

    ''' <summary>
    ''' The _E positions run 1 to 6, and RowIndex is at 5.
    ''' </summary>
    Private Const mintFileName_E As Integer = 1
    Private Const mintSize_E As Integer = 2
    Private Const mintRowID_E As Integer = 3
    Private Const mintBioCode_E As Integer = 4
    Private Const mintRowIndex_E As Integer = 5
    Private Const mintLeaveDate_E As Integer = 6

    'FOR HR VIEW
    Private Const hrDateFiled As Integer = 1
    ''' <summary>
    ''' hrDateFiled takes position 1, and positions run on to hrRowID at 7.
    ''' </summary>
    Private Const hrEmpCode As Integer = 2
    Private Const hrEmployee As Integer = 3
    Private Const hrLate As Integer = 4
    Private Const hrDays As Integer = 5
    Private Const hrNoPay As Integer = 6
    Private Const hrRowID As Integer = 7

    ' >>> view [ grdDFiledLeave2 ]
    Private Const grdDFiledLeave2_B As Integer = 1
    ''' <summary>
    ''' Counting starts at 1 with grdDFiledLeave2_B itself, so the button sits at 2 and the last
    ''' entry, EmpCode_B, at 11.
    ''' </summary>
    Private Const Button_B As Integer = 2
    Private Const Date_B As Integer = 3
    Private Const Authorize_B As Integer = 4
    Private Const LeaveType_B As Integer = 5
    Private Const Reason_B As Integer = 6
    Private Const Time_B As Integer = 7
    Private Const Deduct_B As Integer = 8
    Private Const Approve1_B As Integer = 9
    Private Const LeaveDID_B As Integer = 10
    Private Const EmpCode_B As Integer = 11

    ' >>> view [ grdDFiledLeave3 ]
    Private Const Button_E As Integer = 1
    ''' <summary>
    ''' Button_E holds 1, so RowIndex3_E through UploadDate_E follow at 2 to 7.
    ''' </summary>
    Private Const RowIndex3_E As Integer = 2
    Private Const FileName_E As Integer = 3
    Private Const Size_E As Integer = 4
    Private Const RowID3_E As Integer = 5
    Private Const Biocode_E As Integer = 6
    Private Const UploadDate_E As Integer = 7
    ''' <summary>
    ''' Cancelled and Shift are mutable fields, not constants, and both start at 0.
    ''' </summary>
    Private Cancelled As Integer = 0
    Private Shift As Integer = 0

    Private mcommLogsInsert As ADODB.Command

    ''' <summary>
    ''' The attachment positions begin at 0, unlike the other sets, which begin at 1.
    ''' </summary>
    Private Const AtchView As Integer = 0
    Private Const AtchBiocode As Integer = 1
    Private Const AtchUploaddate As Integer = 2
    Private Const AtchFileName As Integer = 3
    Private Const AtchSize As Integer = 4
    Private Const AtchRowID As Integer = 5
    Private Const AtchFrom As Integer = 6
    Private Const AtchTo As Integer = 7
    Private Const AtchRowIndex As Integer = 8
    Private RowIndex As Integer
    ''' <summary>
    ''' This is evaluated when the page instance is built, so HttpContext.Current must exist at that
    ''' moment. MapPath("~") gives the physical application root, and the subfolder is added with a
    ''' Windows backslash.
    ''' </summary>
    Private SystemDirectory As String = System.Web.HttpContext.Current.Server.MapPath("~") & "\images\Signature"

    Private WorkDays As New ArrayList
#Region "Remaining Balance"
    ''' <summary>
    ''' The integer balances default to 0 until assigned.
    ''' </summary>
    Private pRemainingVL As Integer
    Private pRemainingSL As Integer
    Private pRemainingML As Integer
    Private pRemainingPL As Integer
    Private pRemainingSPL As Integer
    Private pRemainingEMLL As Integer
    Private pRemainingMCW As Integer

    ''' <summary>
    ''' The flags default to False, one for each counter above.
    ''' </summary>
    Private RemainingVL As Boolean
    Private RemainingSL As Boolean
    Private RemainingML As Boolean
    Private RemainingPL As Boolean
    Private RemainingSPL As Boolean
    Private RemainingEMLL As Boolean
    Private RemainingMCW As Boolean
#End Region

End Class
