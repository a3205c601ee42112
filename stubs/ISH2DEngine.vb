' Stand-in for the host CAD program: its 2D engine (ISH.ISH2DEngine). Not the real host.
Imports ISH.ISHCollections
Imports ISH.ISHGeometrics
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.XMLStructure
Imports ISH.ISH2DEngine.ISHGraphObjects

Namespace ISH.ISH2DEngine.ISHGraphObjects
    ''' <summary>
    ''' A graph element; the point it inherits is its insertion point.
    ''' </summary>
    Public Class ISHGBase
        Inherits ISHPoint

        Public Sub New()
            AttachedObjects = New ISHGraphNode(Me)
        End Sub

        Public Property GewerkID As Integer
        Public Property RKVId As String = ""
        Public Property Name As String = ""
        Public Property BlockName As String = ""
        Public Property AcadLayer As String = ""
        Public Property AttachedObjects As Object
        Public Property Document As ISHGDocument
        Public Property IsReadonly As Boolean

        ''' <summary>
        ''' The four corners of the element's box, counter-clockwise from the lower left; a unit box
        ''' around the insertion point.
        ''' </summary>
        Public Overridable ReadOnly Property Extends As ISHPoint()
            Get
                Return BoxCorners(X - 0.5, Y - 0.5, X + 0.5, Y + 0.5)
            End Get
        End Property

        Public Overridable Function PointInObject(p As ISHPoint) As Boolean
            Dim box = Extends
            Return p.X >= box(0).X AndAlso p.X <= box(2).X AndAlso p.Y >= box(0).Y AndAlso p.Y <= box(2).Y
        End Function

        Protected Shared Function BoxCorners(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As ISHPoint()
            Return {New ISHPoint(x1, y1), New ISHPoint(x2, y1), New ISHPoint(x2, y2), New ISHPoint(x1, y2)}
        End Function
    End Class

    ''' <summary>
    ''' A closed outline, such as a room (GewerkID 49).
    ''' </summary>
    Public Class ISHGPolyLine
        Inherits ISHGBase

        Public ReadOnly Property Points As New List(Of ISHPoint)

        Public Overrides ReadOnly Property Extends As ISHPoint()
            Get
                Return BoxCorners(Points.Min(Function(p) p.X), Points.Min(Function(p) p.Y), Points.Max(Function(p) p.X), Points.Max(Function(p) p.Y))
            End Get
        End Property

        ''' <summary>
        ''' Even-odd ray test against the outline.
        ''' </summary>
        Public Overrides Function PointInObject(p As ISHPoint) As Boolean
            Dim inside As Boolean = False
            Dim j As Integer = Points.Count - 1
            For i As Integer = 0 To Points.Count - 1
                Dim a = Points(i), b = Points(j)
                If (a.Y > p.Y) <> (b.Y > p.Y) AndAlso p.X < (b.X - a.X) * (p.Y - a.Y) / (b.Y - a.Y) + a.X Then
                    inside = Not inside
                End If
                j = i
            Next
            Return inside
        End Function
    End Class

    Public Class ISHGIcon
        Inherits ISHGBase

        Public Property Width As Double = 1
        Public Property Height As Double = 1
        Public Property OffsetX As Double
        Public Property OffsetY As Double

        Public Overrides ReadOnly Property Extends As ISHPoint()
            Get
                Return BoxCorners(X + OffsetX, Y + OffsetY, X + OffsetX + Width, Y + OffsetY + Height)
            End Get
        End Property
    End Class

    Public Class ISHGGroupInstance
        Inherits ISHGBase
    End Class
End Namespace

Namespace ISH.ISH2DEngine.ISHDocuments
    Public Class CommandCommitAbortEventArgs
        Inherits EventArgs

        Public Sub New(commandText As String, commandObj As Object)
            Me.CommandText = commandText
            Me.CommandObj = commandObj
        End Sub

        Public ReadOnly Property CommandText As String
        Public ReadOnly Property CommandObj As Object
    End Class

    Public Class ExternalDrawObjectsEventArgs
        Inherits EventArgs

        Public Sub New(overlayDrawMode As Integer, graphics As Graphics)
            Me.OverlayDrawMode = overlayDrawMode
            Me.Graphics = graphics
        End Sub

        Public ReadOnly Property OverlayDrawMode As Integer
        Public ReadOnly Property Graphics As Graphics
    End Class

    ''' <summary>
    ''' The drawing: its objects, selection, modes and commands. The view transform is the identity.
    ''' </summary>
    Public Class ISHGDocument
        Public Enum SnapModeEnum
            None
            Automatic
        End Enum

        Public Class DrawCommands
            Public Const Move As String = "Move"
            Public Const GripPointMove As String = "GripPointMove"
        End Class

        Public Delegate Sub CommandCommitAbort(sender As Object, e As CommandCommitAbortEventArgs)
        Public Delegate Sub ExternalDrawObjects(sender As Object, e As ExternalDrawObjectsEventArgs)

        Private ReadOnly m_CommandHandlers As New Dictionary(Of String, CommandCommitAbort)
        Private ReadOnly m_DrawDelegates As New Dictionary(Of String, ExternalDrawObjects)

        Public ReadOnly Property GraphObjects As New ISHHashArrayList
        Public ReadOnly Property SelectedObjects As New ISHHashArrayList
        Public Property GraphEditmode As Boolean
        Public Property GraphEditmodeDisabled As Boolean
        Public Property SnapMode As SnapModeEnum
        Public Property DropNotifySubscribers As Boolean
        Public Property RotationNullPoint As New ISHPoint
        Public Property Rotation As Double

        ''' <summary>
        ''' The Move command: moves the objects by dx, dy, then hands them to every handler added
        ''' with AddEventHandler.
        ''' </summary>
        Public Sub Move(objects As ArrayList, dx As Double, dy As Double)
            For Each obj As ISHGBase In objects
                obj.X += dx
                obj.Y += dy
                If TypeOf obj Is ISHGPolyLine Then
                    For Each p In CType(obj, ISHGPolyLine).Points
                        p.X += dx
                        p.Y += dy
                    Next
                End If
            Next
            For Each handler In m_CommandHandlers.Values.ToList()
                handler(Me, New CommandCommitAbortEventArgs(DrawCommands.Move, objects))
            Next
        End Sub

        Public Sub DeselectObjects()
            SelectedObjects.Clear()
        End Sub

        ''' <summary>
        ''' A handler added again under the same name replaces the earlier one.
        ''' </summary>
        Public Sub AddEventHandler(name As String, handler As CommandCommitAbort)
            m_CommandHandlers(name) = handler
        End Sub

        Public Sub SetExternalDrawObjectsDelegate(name As String, drawDelegate As ExternalDrawObjects, order As Integer)
            m_DrawDelegates(name) = drawDelegate
        End Sub

        Public Function TransformPoint(p As ISHPoint) As PointF
            Return p.ToPointF()
        End Function

        Public Function TransformPointWithRotation(p As ISHPoint) As PointF
            Return RotatePoint(RotationNullPoint, p, Rotation).ToPointF()
        End Function

        Public Function TransformPoints(p As ISHPoint()) As PointF()
            Return p.Select(Function(q) TransformPoint(q)).ToArray()
        End Function

        Public Function TransformPointsWithRotation(p As ISHPoint()) As PointF()
            Return p.Select(Function(q) TransformPointWithRotation(q)).ToArray()
        End Function

        ''' <summary>
        ''' Rotates p around center by angle radians.
        ''' </summary>
        Public Function RotatePoint(center As ISHPoint, p As ISHPoint, angle As Double) As ISHPoint
            Dim dx = p.X - center.X, dy = p.Y - center.Y
            Return New ISHPoint(center.X + dx * System.Math.Cos(angle) - dy * System.Math.Sin(angle),
                                center.Y + dx * System.Math.Sin(angle) + dy * System.Math.Cos(angle))
        End Function
    End Class
End Namespace

Namespace ISH.ISH2DEngine.Math
    Public Class Math
        ''' <summary>
        ''' The angle in radians of the line from p1 to p2 against the x axis.
        ''' </summary>
        Public Shared Function AngleFromXAxisPointF(p1 As PointF, p2 As PointF) As Double
            Return System.Math.Atan2(p2.Y - p1.Y, p2.X - p1.X)
        End Function
    End Class
End Namespace
