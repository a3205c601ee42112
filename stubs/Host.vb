' Stand-in for the host CAD program: its logging, settings, reports, help, header control,
' security and markup parts (ISH, ISH.Utilites, ISH.BLL, ISH.Win.Forms.Elements, LROOESecure,
' Markup.Core). Not the real host.
Imports System.IO
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.XMLStructure.XMLDocument

Namespace ISH
    ''' <summary>
    ''' Writes errors to standard error.
    ''' </summary>
    Public Class LogHandler
        Public Shared Sub LogError(type As Type, text As String, ex As Exception)
            Console.Error.WriteLine("{0}: {1} {2}", type.Name, text, ex?.Message)
        End Sub

        Public Shared Sub ShowError(type As Type, text As String, ex As Exception)
            LogError(type, text, ex)
        End Sub
    End Class
End Namespace

Namespace ISH.Utilites
    ''' <summary>
    ''' The host's settings.
    ''' </summary>
    Public Class PropertyService
        Private Shared ReadOnly m_Values As New Dictionary(Of String, Object)

        Public Shared Function [Get](Of T)(key As String, defaultValue As T) As T
            Return If(m_Values.ContainsKey(key), CType(m_Values(key), T), defaultValue)
        End Function

        Public Shared Sub [Set](Of T)(key As String, value As T)
            m_Values(key) = value
        End Sub
    End Class

    Public Class Info
        ''' <summary>
        ''' DOMAIN\user of the user running the host.
        ''' </summary>
        Public Shared ReadOnly Property UserName As String
            Get
                Return Environment.UserDomainName & "\" & Environment.UserName
            End Get
        End Property
    End Class
End Namespace

Namespace ISH.BLL
    Public Class ISHHelpProvider
        Inherits HelpProvider

        ''' <summary>
        ''' Points the help at the .chm file named after the type's assembly, beside it.
        ''' </summary>
        Public Sub InitializeHelpNamespaceFromType(type As Type)
            HelpNamespace = Path.ChangeExtension(type.Assembly.Location, ".chm")
        End Sub
    End Class
End Namespace

Namespace ISH.BLL.LROOE
    Public Class UpdateReportDataSetEventArgs
        Inherits EventArgs

        Public Property ReportName As String
        Public Property Data As DataTable
        Public Property UpdatedData As DataTable
    End Class

    ''' <summary>
    ''' A report window on the selected objects.
    ''' </summary>
    Public Class FReports
        Inherits Form

        Private WithEvents m_Arrange As New Button With {.Text = "Nebeneinander", .Dock = DockStyle.Top}
        Private WithEvents m_Minimize As New Button With {.Text = "Alle minimieren", .Dock = DockStyle.Top}
        Private WithEvents m_Restore As New Button With {.Text = "Alle wiederherstellen", .Dock = DockStyle.Top}

        Public Event UpdateReportDataSet(sender As Object, e As UpdateReportDataSetEventArgs)
        Public Event ArrangeWindows(sender As Object, e As EventArgs)
        Public Event MinimizeWindows(sender As Object, e As EventArgs)
        Public Event RestoreWindows(sender As Object, e As EventArgs)

        Public Sub New()
            Controls.AddRange({m_Restore, m_Minimize, m_Arrange})
        End Sub

        Public ReadOnly Property ID As Guid = Guid.NewGuid()
        Public Property SelectedObjects As String
        Public Property ObjectList As String()

        ''' <summary>
        ''' Loads a report's rows; the plug-ins may hand back other rows through UpdatedData.
        ''' </summary>
        Public Function LoadReport(reportName As String, data As DataTable) As DataTable
            Dim e As New UpdateReportDataSetEventArgs With {.ReportName = reportName, .Data = data}
            RaiseEvent UpdateReportDataSet(Me, e)
            Return If(e.UpdatedData, data)
        End Function

        Private Sub m_Arrange_Click(sender As Object, e As EventArgs) Handles m_Arrange.Click
            RaiseEvent ArrangeWindows(Me, e)
        End Sub

        Private Sub m_Minimize_Click(sender As Object, e As EventArgs) Handles m_Minimize.Click
            RaiseEvent MinimizeWindows(Me, e)
        End Sub

        Private Sub m_Restore_Click(sender As Object, e As EventArgs) Handles m_Restore.Click
            RaiseEvent RestoreWindows(Me, e)
        End Sub
    End Class
End Namespace

Namespace ISH.BLL.Common
    ''' <summary>
    ''' Keys of the current document's objects as lists for an SQL IN clause.
    ''' </summary>
    Public Class ObjectKeyProvider
        ''' <summary>
        ''' The floors of the rooms (GewerkID 49): each room's RKVId up to its last "-", quoted, once each.
        ''' </summary>
        Public Shared ReadOnly Property GetFloorIds_FromROOMs_SQLIn As String
            Get
                Dim ids = From room As ISHGBase In XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
                          Where room.GewerkID = 49 AndAlso room.RKVId.Contains("-")
                          Select "'" & room.RKVId.Substring(0, room.RKVId.LastIndexOf("-")) & "'" Distinct
                Return String.Join(",", ids)
            End Get
        End Property

        ''' <summary>
        ''' The RKVIds of the selected objects, quoted; the area is not looked at.
        ''' </summary>
        Public Shared Function GetRKVIds_FromCurrentSel_SQLIn(area As String) As String
            Return String.Join(",", From elem As ISHGBase In XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects
                                    Where elem.RKVId <> "" Select "'" & elem.RKVId & "'")
        End Function
    End Class
End Namespace

Namespace ISH.Win.Forms.Elements
    ''' <summary>
    ''' The title bar of a plug-in panel with its Help and Reports buttons.
    ''' </summary>
    Public Class ucHeader
        Inherits UserControl

        Private ReadOnly m_Title As New Label With {.Dock = DockStyle.Fill}
        Private WithEvents m_Help As New Button With {.Text = "?", .Dock = DockStyle.Right}
        Private WithEvents m_Reports As New Button With {.Text = "Reports", .Dock = DockStyle.Right, .Visible = False}

        Public Event HelpClicked(sender As Object, e As EventArgs)
        Public Event ReportClicked(sender As Object, e As EventArgs)

        Public Sub New()
            Controls.AddRange({m_Title, m_Reports, m_Help})
        End Sub

        Public Property Title As String
            Get
                Return m_Title.Text
            End Get
            Set(value As String)
                m_Title.Text = value
            End Set
        End Property

        Public Property ShowReports As Boolean
            Get
                Return m_Reports.Visible
            End Get
            Set(value As Boolean)
                m_Reports.Visible = value
            End Set
        End Property

        Public Property ShowHelp As Boolean
            Get
                Return m_Help.Visible
            End Get
            Set(value As Boolean)
                m_Help.Visible = value
            End Set
        End Property

        Private Sub m_Help_Click(sender As Object, e As EventArgs) Handles m_Help.Click
            RaiseEvent HelpClicked(Me, e)
        End Sub

        Private Sub m_Reports_Click(sender As Object, e As EventArgs) Handles m_Reports.Click
            RaiseEvent ReportClicked(Me, e)
        End Sub
    End Class
End Namespace

Namespace LROOESecure
    Public Class LROOESecurityPolicy
        Public Property AllowRead As Boolean
        Public Property GroupLevel As Integer
    End Class

    ''' <summary>
    ''' No security server stands behind this: every policy grants nothing.
    ''' </summary>
    Public Class LROOESecurityProvider
        Public Shared Function GetInheritedSecPolicy(name As String) As LROOESecurityPolicy
            Return New LROOESecurityPolicy()
        End Function

        Public Shared Function GetInheritedSecPolicyProjectDependend(name As String, projectKey As String) As LROOESecurityPolicy
            Return New LROOESecurityPolicy()
        End Function
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SecurityInfoAttribute
        Inherits Attribute

        Public ReadOnly Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class
End Namespace

Namespace Markup.Core
    ''' <summary>
    ''' The Markup plug-in's state: whether a markup is active.
    ''' </summary>
    Public Class Markup
        Public Shared ReadOnly Property Instance As New Markup
        Public Property MarkupActive As Boolean
    End Class
End Namespace
