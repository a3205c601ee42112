' Stand-in for the host CAD program: its collections and geometry (ISH.ISHCollections, ISH.ISHGeometrics). Not the real host.
Namespace ISH.ISHCollections
    Public Class ISHHashArrayList
        Inherits ArrayList
    End Class

    ''' <summary>
    ''' Theme-field values by name; names are case-insensitive and a missing one reads as Nothing.
    ''' </summary>
    Public Class ISHStringDictonary
        Private ReadOnly m_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(name As String) As String
            Get
                Dim value As String = Nothing
                m_Values.TryGetValue(name, value)
                Return value
            End Get
            Set(value As String)
                m_Values(name) = value
            End Set
        End Property

        Public ReadOnly Property AllKeys As String()
            Get
                Return m_Values.Keys.ToArray()
            End Get
        End Property

        Public ReadOnly Property Keys As ICollection(Of String)
            Get
                Return m_Values.Keys
            End Get
        End Property

        Public Function ContainsKey(name As String) As Boolean
            Return m_Values.ContainsKey(name)
        End Function
    End Class
End Namespace

Namespace ISH.ISHGeometrics
    Public Class ISHPoint
        Public Property X As Double
        Public Property Y As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Function FromPointF(p As PointF) As ISHPoint
            Return New ISHPoint(p.X, p.Y)
        End Function

        Public Function ToPointF() As PointF
            Return New PointF(CSng(X), CSng(Y))
        End Function
    End Class
End Namespace
