' Declares the per-request fields of the eLeave page: an ADODB connection and recordset, a run of
' integer positions, counters, lists, a signature folder path, size constants and a proxy object.
' ASP.NET builds a new page instance for each request, so none of these values carry over between
' requests.
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports ShiftAdjustments
Imports System.Drawing
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class eLeave
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Variables"
    Dim dbConn As New ADODB.Connection
    Dim dbRs As ADODB.Recordset

    ''' <summary>
    ''' Numbered 0 through 26 in declaration order, so adding one in the middle means shifting every
    ''' value after it.
    ''' </summary>
    Dim gbnFIcon As Integer = 0
    Dim gLblDateFiled As Integer = 1
    Dim gLblDays As Integer = 2
    Dim gLblDeduction As Integer = 3
    Dim gLblLeaveType As Integer = 4
    Dim gLblStatus As Integer = 5
    Dim gDateFiled As Integer = 6
    Dim gCode As Integer = 7
    Dim gFrom As Integer = 8
    Dim gTo As Integer = 9
    Dim gDays As Integer = 10
    Dim gDeduction As Integer = 11
    Dim gLeaveType As Integer = 12
    Dim gOfficer As Integer = 13
    Dim gEmail As Integer = 14
    Dim gCC As Integer = 15
    Dim gReason As Integer = 16
    Dim gRemarks As Integer = 17
    Dim gStatus As Integer = 18
    Dim gAuthorized As Integer = 19
    Dim gDeductible As Integer = 20
    Dim gPosted As Integer = 21
    Dim gID As Integer = 22
    Dim gAttachment As Integer = 23
    Dim gIsLate As Integer = 24
    Dim gOfficer2 As Integer = 25
    Dim gEmail2 As Integer = 26
    '-------------------------------------------

    Dim Deduct_C As Decimal = 0
    Dim RowIndex_C As Integer = 0

    Dim LeaveTypesUsingTime As New List(Of String)
    Dim EndorserRemarks As Integer = 0
    Dim ApproverRemarks As Integer = 0
    Dim Cancelled As Integer = 0
    Dim Shift As Integer = 0
    Dim Biocode As Integer = 0
    Dim WorkDays As New ArrayList
    Dim ArrHeaderText As New ArrayList

    ''' <summary>
    ''' Evaluated when the page is constructed, so HttpContext.Current must exist then; it appends
    ''' \images\Signature to the physical path of the application root.
    ''' </summary>
    Dim SystemDirectory As String = HttpContext.Current.Server.MapPath("~") & "\images\Signature"
    Dim dOneMB As Decimal = 1024
    ''' <summary>
    ''' Works out to 2048, twice dOneMB.
    ''' </summary>
    Dim dTwoMB As Decimal = 1024 * 2

    Dim pCountToDisplayAI As Integer = 2
#End Region

    Dim Proxy As New ProxyLayer

    Public Sub New()
    End Sub

End Class
