' Stand-in for the VSTO run-time that hosts the add-in: not VSTO. Only what ThisAddIn.Designer.vb calls,
' and the entry point through which the stand-in Visio program starts an add-in.
Namespace Microsoft.VisualStudio.Tools.Office
    Public Interface IOfficeEntryPoint
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
    End Interface
End Namespace

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal index As Integer)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools
    ''' <summary>Cached data of a document; nothing is cached here, so no add-in gets one.</summary>
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(ByVal hostItem As Object)
        Sub StartCaching(ByVal hostItem As Object, ByVal memberName As String)
        Sub StopCaching(ByVal hostItem As Object, ByVal memberName As String)
        Function IsCached(ByVal hostItem As Object, ByVal memberName As String) As Boolean
        Function NeedsFill(ByVal hostItem As Object, ByVal memberName As String) As Boolean
    End Interface

    Public Class AddIn
        Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint

        Public Event Startup As EventHandler

        Public Sub New(ByVal primaryCookie As String, ByVal identifier As String)
        End Sub

        ''' <summary>The application object that the host hands over before it starts the add-in.</summary>
        Public Property HostApplication As Object

        Protected ReadOnly Property DataHost As ICachedDataHost
            Get
                Return Nothing
            End Get
        End Property

        Protected Function GetHostItem(Of T)(ByVal type As Type, ByVal name As String) As T
            Return CType(HostApplication, T)
        End Function

        Protected Overridable Sub Initialize() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.Initialize
        End Sub

        Protected Overridable Sub InitializeDataBindings() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.InitializeDataBindings
        End Sub

        Protected Overridable Sub FinishInitialization() Implements Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint.FinishInitialization
        End Sub

        Protected Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub
    End Class
End Namespace
