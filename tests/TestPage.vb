Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.WebControls

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The page the tests run: its Page_Load calls the job that a test hands in.
Public Class TestPage
    Inherits Page
    ''' <summary>
    ''' The field is Shared so that the page instance ASP.NET creates can reach the job. Host.Run
    ''' sets it just before each request, which is why parallel test runs are turned off.
    ''' </summary>
    Public Shared Job As Action(Of TestPage)
    ''' <summary>
    ''' These public fields are filled by the page framework from the controls with matching IDs in
    ''' Test.aspx.
    ''' </summary>
    Public txtName, txtAge As TextBox
    Public btnGo As Button
    Public cmbColor As DropDownList
    Public lstItems As ListBox
    Public lblNote As Label
    Public lnkHome As HyperLink

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Job.Invoke(Me)
    End Sub
End Class

''' <summary>
''' Reply is Serializable so it can be passed back from the ASP.NET app domain to the test's app
''' domain.
''' </summary>
<Serializable>
Public Class Reply
    Public Body As String
    Public Headers As String
End Class

' A request as ASP.NET gets it, that keeps the headers and files that the page sends back.
Public Class TestRequest
    Inherits SimpleWorkerRequest
    Private ReadOnly sServer As String
    Private ReadOnly twOut As TextWriter
    Private bClosed As Boolean
    Public ReadOnly Headers As New StringWriter

    ''' <summary>
    ''' Every request is for Test.aspx. The writer receives the body, and it is kept so that file
    ''' responses can be written straight into it.
    ''' </summary>
    Public Sub New(ByVal sQuery As String, ByVal twWriter As TextWriter, ByVal sServerName As String)
        MyBase.New("Test.aspx", sQuery, twWriter)
        twOut = twWriter
        sServer = sServerName
    End Sub

    Public Overrides Function GetServerName() As String
        Return sServer
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal nIndex As Integer) As String
        ' The Host header reports the chosen server name, which lets a request appear to come from
        ' a host other than localhost.
        Return If(nIndex = HeaderHost, sServer, MyBase.GetKnownRequestHeader(nIndex))
    End Function

    Public Overrides Sub SendKnownResponseHeader(ByVal nIndex As Integer, ByVal sValue As String)
        ' Each header is stored as "Name: value" on its own line so it can be searched as text.
        Headers.WriteLine(GetKnownResponseHeaderName(nIndex) & ": " & sValue)
    End Sub

    Public Overrides Sub SendUnknownResponseHeader(ByVal sName As String, ByVal sValue As String)
        Headers.WriteLine(sName & ": " & sValue)
    End Sub

    Public Overrides Sub SendResponseFromFile(ByVal sFile As String, ByVal nOffset As Long, ByVal nLength As Long)
        ' Files the response sends by path are read back, and the requested part is written into
        ' the body unless the connection has been closed.
        If Not bClosed Then twOut.Write(File.ReadAllText(sFile).Substring(nOffset, nLength))
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal aData() As Byte, ByVal nLength As Integer)
        If Not bClosed Then MyBase.SendResponseFromMemory(aData, nLength)
    End Sub

    ' As a real server does, sends nothing after Response.Close.
    Public Overrides Sub CloseConnection()
        bClosed = True
    End Sub
End Class

Public Class Host
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Runs inside the ASP.NET app domain. It sets the job, hands one request to the runtime, then
    ''' gathers the body and the recorded headers.
    ''' </summary>
    Public Function Run(ByVal oJob As Action(Of TestPage), ByVal sQuery As String, ByVal sServerName As String) As Reply
        Dim swBody As New StringWriter
        Dim wrRequest As New TestRequest(sQuery, swBody, sServerName)
        TestPage.Job = oJob
        HttpRuntime.ProcessRequest(wrRequest)
        Return New Reply With {.Body = swBody.ToString(), .Headers = wrRequest.Headers.ToString()}
    End Function

    ''' <summary>
    ''' Returning Nothing keeps the remoting proxy alive for the whole run instead of letting its
    ''' lease expire.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

' Runs a job in Test.aspx through ASP.NET and gives back what the page sent (Html: its body, decoded).
Public Module Pages
    ' A query that makes ASP.NET take the request as a postback.
    Public Const PostBack As String = "__EVENTTARGET="
    ''' <summary>
    ''' A fresh folder under the temp path is used for each run, so files from earlier runs cannot
    ''' interfere.
    ''' </summary>
    Public ReadOnly SiteDir As String = Path.Combine(Path.GetTempPath(), "xlibtests-" & Guid.NewGuid().ToString("N"))
    Private oHost As Host

    Public Function Send(ByVal oJob As Action(Of TestPage), Optional ByVal sQuery As String = "", _
            Optional ByVal sServerName As String = "localhost") As Reply
        ' The host is built only once. Test.aspx goes to the site root and every DLL beside the
        ' tests goes into its bin folder, where ASP.NET loads them.
        If oHost Is Nothing Then
            Dim sBase As String = AppDomain.CurrentDomain.BaseDirectory
            Directory.CreateDirectory(Path.Combine(SiteDir, "bin"))
            File.Copy(Path.Combine(sBase, "Site", "Test.aspx"), Path.Combine(SiteDir, "Test.aspx"))
            For Each sDll As String In Directory.GetFiles(sBase, "*.dll")
                File.Copy(sDll, Path.Combine(SiteDir, "bin", Path.GetFileName(sDll)))
            Next
            ' CreateApplicationHost starts a new app domain rooted at SiteDir and returns a proxy
            ' to a Host inside it.
            oHost = ApplicationHost.CreateApplicationHost(GetType(Host), "/", SiteDir)
        End If
        Return oHost.Run(oJob, sQuery, sServerName)
    End Function

    Public Function Html(ByVal oJob As Action(Of TestPage), Optional ByVal sQuery As String = "", _
            Optional ByVal sServerName As String = "localhost") As String
        ' The body is HTML-decoded so the expected strings can use plain characters instead of
        ' entities.
        Return HttpUtility.HtmlDecode(Send(oJob, sQuery, sServerName).Body)
    End Function
End Module
