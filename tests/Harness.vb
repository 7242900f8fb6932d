Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The forms share default instances and one message loop: no test runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-in server once, on a fresh copy of the sample data, and points the program's
''' settings at it. Each test class inherits from it; after each test the forms are gone and the
''' service and tool action are back at their defaults.
''' </summary>
Public MustInherit Class Harness
    Implements IDisposable

    Private Shared server As StandIn.StandInServer
    Private ReadOnly folders As New List(Of String)
    Protected Shared DataFolder As String
    Protected Shared LogFolder As String

    Protected Sub New()
        If server Is Nothing Then
            DataFolder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
            FileIO.FileSystem.CopyDirectory("sample", DataFolder)
            server = New StandIn.StandInServer(FreePort(), DataFolder)
            ' Under Mono the program's C:\Logs is the folder C:/Logs of the working folder.
            LogFolder = Directory.CreateDirectory(Path.Combine(Environment.CurrentDirectory, "C:", "Logs")).FullName
        End If
        For Each key In {"creatorUrl", "iamUrl", "calravioIamUrl", "calravioCreatorUrl"}
            SetSetting(key, server.Url)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        SetSetting("service", Nothing)
        SetSetting("toolAction", Nothing)
        For Each folder In folders
            Directory.Delete(folder, True)
        Next
    End Sub

    Protected Shared ReadOnly Property ServerUrl As String
        Get
            Return server.Url
        End Get
    End Property

    ''' <summary>
    ''' Sets one of the program's appSettings; Nothing brings back Util's default. Once System.Web is
    ''' in use (Util's first UrlEncode does it), Mono reads appSettings through it, from one kept copy.
    ''' </summary>
    Protected Shared Sub SetSetting(ByVal key As String, ByVal value As String)
        Web.HttpUtility.UrlEncode(" ")
        Dim settings As NameValueCollection = ConfigurationManager.AppSettings
        GetType(NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(settings, False)
        settings(key) = value
    End Sub

    ''' <summary>A new empty folder, deleted after the test.</summary>
    Protected Function NewFolder() As String
        folders.Add(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName)
        Return folders.Last()
    End Function

    Protected Shared Function FreePort() As Integer
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Clicks the button and returns the message boxes it showed, each as "caption: text", closing
    ''' them as a user would. A timer started before the click ticks inside the box's modal loop.
    ''' </summary>
    Protected Shared Function Click(ByVal button As Button) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                    shown.Add(box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        timer.Start()
        button.PerformClick()
        timer.Stop()
        timer.Dispose()
        Return shown
    End Function

    ''' <summary>Shows the Login form, as the program starts it, and signs in.</summary>
    Protected Shared Function SignIn(ByVal user As String, ByVal password As String) As List(Of String)
        Dim login = Global.FileDownloader.My.Forms.Login
        login.Show()
        login.username.Text = user
        login.password.Text = password
        Return Click(login.signin)
    End Function

    Protected Shared Function VisibleForms() As String()
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).Select(Function(f) f.Name).ToArray()
    End Function
End Class
