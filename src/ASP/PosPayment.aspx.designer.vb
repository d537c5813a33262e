Option Strict On
Option Explicit On

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class common_pospayment_aspx
    Inherits Global.Common_PosPayment
    Implements Global.System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/Common/PosPayment.aspx"
        If Not __initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/Common/PosPayment.aspx"
            dependencies(1) = "~/Common/PosPayment.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As Global.System.Web.UI.HtmlControls.HtmlTitle
        Dim title As New Global.System.Web.UI.HtmlControls.HtmlTitle()
        Return title
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As Global.System.Web.UI.HtmlControls.HtmlHead
        Dim head As New Global.System.Web.UI.HtmlControls.HtmlHead("head")
        Dim title As Global.System.Web.UI.HtmlControls.HtmlTitle = Me.__BuildControl__control3()
        Dim parser As Global.System.Web.UI.IParserAccessor = head
        parser.AddParsedSubObject(title)
        Return head
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlform1() As Global.System.Web.UI.HtmlControls.HtmlForm
        Dim form As New Global.System.Web.UI.HtmlControls.HtmlForm()
        Me.form1 = form
        form.ID = "form1"
        Dim parser As Global.System.Web.UI.IParserAccessor = form
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "    <div>" & vbCrLf & "    " & vbCrLf & "    </div>" & vbCrLf & "    "))
        Return form
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As common_pospayment_aspx)
        Me.InitializeCulture()
        Dim head As Global.System.Web.UI.HtmlControls.HtmlHead
        Dim form As Global.System.Web.UI.HtmlControls.HtmlForm
        Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        head = Me.__BuildControl__control2()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = Me.__BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1616687229
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
