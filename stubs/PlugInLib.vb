' Stand-in for the host CAD program: its plug-in library (ISH.PlugInLib). Not the real host.
Imports WeifenLuo.WinFormsUI.Docking
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument

Namespace ISH.PlugInLib
    ''' <summary>
    ''' One call of PublishInformation, kept for the host to read.
    ''' </summary>
    Public Class Publication
        Public Receiver As String
        Public Sender As String
        Public Key As String
        Public Data As Dictionary(Of String, PropertyValue)
    End Class

    Public Class PlugInManager
        Public Shared ReadOnly Property Instance As New PlugInManager

        Public ReadOnly Property ElementsDataProviders As New Dictionary(Of String, IElementsDataProvider)

        ''' <summary>
        ''' Every publication in the order it was made.
        ''' </summary>
        Public ReadOnly Property Publications As New List(Of Publication)

        Public Sub PublishInformation(receiver As String, sender As String, key As String, data As Object)
            Publications.Add(New Publication With {.Receiver = receiver, .Sender = sender, .Key = key, .Data = data})
        End Sub

        Public Function QueryInformation(key As String, queried As String, sender As String) As Object
            If key = "IsMarkupActive" AndAlso queried = "Markup" Then Return Markup.Core.Markup.Instance.MarkupActive
            Return Nothing
        End Function

        Public Sub RefreshDWFView()
        End Sub

        Public Sub ZoomOnElement(element As ISHGBase)
        End Sub
    End Class

    Public Interface IPlugIn
        Property ContainerForm As Form
        Property ContainerFormMenu As MenuStrip
        Property DockingForm As IDockContent
        Property PlugInManager As PlugInManager
        Event PlugInClosed(sender As Object)
        Event PlugInError(sender As Object)
        Sub CollectedDataChanged(sender As Object)
        Sub GraphDocChanged(GraphDoc As ISHGDocument)
        Sub InitializeContainerForm()
        Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean
        Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object)
        Function QueryInformation(Key As String, Queried As String, sender As String) As Object
        Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList)
        Function ShutDownPlugIn() As Boolean
        Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor)
        Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor)
        Sub XMLDocChanged(CurrXMLDoc As XMLDoc)
    End Interface

    ''' <summary>
    ''' A plug-in panel; the host sets ContainerForm, ContainerFormMenu and PlugInManager.
    ''' </summary>
    Public Class AbstractPlugInUC
        Inherits UserControl
        Implements IPlugIn

        Public Property ContainerForm As Form Implements IPlugIn.ContainerForm
        Public Property ContainerFormMenu As MenuStrip Implements IPlugIn.ContainerFormMenu
        Public Property DockingForm As IDockContent Implements IPlugIn.DockingForm
        Public Property PlugInManager As PlugInManager Implements IPlugIn.PlugInManager
        Public Event PlugInClosed(sender As Object) Implements IPlugIn.PlugInClosed
        Public Event PlugInError(sender As Object) Implements IPlugIn.PlugInError

        Public Overridable Sub CollectedDataChanged(sender As Object) Implements IPlugIn.CollectedDataChanged
        End Sub

        Public Overridable Sub GraphDocChanged(GraphDoc As ISHGDocument) Implements IPlugIn.GraphDocChanged
        End Sub

        Public Overridable Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm
        End Sub

        Public Overridable Function InitializePlugIn(GraphDoc As ISHGDocument, CurrXMLDoc As XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
            Return True
        End Function

        Public Overridable Sub PublishInformation(Receiver As String, Sender As String, Key As String, Data As Object) Implements IPlugIn.PublishInformation
        End Sub

        Public Overridable Function QueryInformation(Key As String, Queried As String, sender As String) As Object Implements IPlugIn.QueryInformation
            Return Nothing
        End Function

        Public Overridable Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged
        End Sub

        Public Overridable Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
            Return True
        End Function

        Public Overridable Sub UpgradeElementProperties(BaseElement As ISHGBase, Values As ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties
        End Sub

        Public Overridable Sub UpgradeTypeDescriptorBeforSelect(SelectedObject As ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect
        End Sub

        Public Overridable Sub XMLDocChanged(CurrXMLDoc As XMLDoc) Implements IPlugIn.XMLDocChanged
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute

        Public ReadOnly Values As Object()

        Public Sub New(name As String, flag As Boolean, text As String)
            Values = {name, flag, text}
        End Sub

        Public Sub New(name As String, flag As Boolean, text As String, flag2 As Boolean, text2 As String)
            Values = {name, flag, text, flag2, text2}
        End Sub
    End Class

    Public Class PropertyValue
        Public Property Name As String
        Public Property Value As Object

        ''' <summary>
        ''' The display name, category, description and type name are not kept.
        ''' </summary>
        Public Sub New(name As String, value As Object, displayName As String, category As String, description As String, typeName As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class
End Namespace
