' Stand-in for the VSTO runtime (Microsoft.Office.Tools.Outlook and Microsoft.Office.Tools.Ribbon):
' what an add-in's designer files build on, held in memory. The host program calls Initialize,
' OnStartup and OnShutdown on the add-in, and OnLoad on each ribbon; it presses ribbon buttons
' with PerformClick.
Imports System.ComponentModel
Imports System.Drawing
Imports Microsoft.Office.Tools.Ribbon

Namespace Microsoft.Office.Tools.Outlook

    Public Class Factory
        Private ReadOnly ribbonFactory As New RibbonFactory()

        Public Function GetRibbonFactory() As RibbonFactory
            Return ribbonFactory
        End Function
    End Class

    Public Interface IFormRegion
    End Interface

    Public Class FormRegionCollectionBase
        Protected ReadOnly FormRegions As IList(Of IFormRegion)

        Public Sub New(ByVal list As IList(Of IFormRegion))
            FormRegions = list
        End Sub
    End Class

    Public MustInherit Class OutlookAddInBase
        Private ReadOnly serviceProvider As IServiceProvider
        Private ReadOnly formRegions As New List(Of IFormRegion)

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(ByVal factory As Factory, ByVal serviceProvider As IServiceProvider)
            Me.serviceProvider = serviceProvider
        End Sub

        Public Overridable Sub Initialize()
        End Sub

        Public Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        ' The host hands in its objects, such as its Application.
        Protected Function GetHostItem(Of T)() As T
            Return CType(serviceProvider.GetService(GetType(T)), T)
        End Function

        Public Function GetFormRegions() As IList(Of IFormRegion)
            Return formRegions
        End Function

        ''' <summary>
        ''' windowObject is ignored in this stub, so every window gets a collection over the one
        ''' shared list of form regions. VSTO returns the form regions open in the given Outlook
        ''' window.
        ''' </summary>
        Public Function GetFormRegions(ByVal windowObject As Object, ByVal collectionType As Type) As Object
            Return Activator.CreateInstance(collectionType, formRegions)
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
        Public Property OfficeId As String
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    ' Layout is the host's drawing: these calls have nothing to do here.
    Public Class RibbonComponent
        Public Property Name As String
        Public Property Label As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent

        Public ReadOnly Property ControlId As New RibbonControlId()
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent

        Public ReadOnly Property Items As New List(Of RibbonComponent)
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent

        Public Property Image As Image
        Public Property ShowImage As Boolean

        Public Event Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class

    Public Class RibbonBase
        Inherits Component

        Public Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)

        Public Event Load(ByVal sender As Object, ByVal e As RibbonUIEventArgs)

        Public Sub OnLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly factory As RibbonFactory

        Public Sub New(ByVal factory As RibbonFactory)
            Me.factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function

        ' One window's ribbons: the stand-in host has one window, so it is this collection.
        Protected Function GetRibbonContextCollection(Of T As RibbonCollectionBase)(ByVal context As Object) As T
            ' The context is ignored, so every window shares the same ribbons. VSTO keeps a
            ' separate set of ribbon instances for each Outlook window.
            Return CType(Me, T)
        End Function
    End Class

End Namespace
