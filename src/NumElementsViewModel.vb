' Backs a WPF view that lets the user number graph elements of the current drawing in click order,
' and shows the result as an overlay. A pluggable INumElementsStrategy decides which elements can
' be numbered, supplies the numberable list and writes numbers back; the view model keeps that
' list, the running CurrentNumber and the Config read from the XMLDoc. Graph selection events feed
' SelectedGraphElementsChanged, which loads the list when idle and assigns the next number to the
' clicked element while numbering. ExternalDraw paints circles, wires and number labels from the
' same list. Numbering must be started through CommandStartStopNumbering, which needs an active
' markup and locks graph editing until Finish or Abort; RaiseCommandExecuteChanged must follow
' every state change so the Prism commands' enabled state stays current.
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Data
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH2DEngine.ISHGraphObjects.ISHGGroupInstance
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.NewElements
Imports Microsoft.VisualBasic

''' <summary>
''' Implements IDataErrorInfo so a binding to CurrentNumber can show validation text; the same
''' indexer is also queried internally to block number assignment while the value is invalid.
''' </summary>
Public Class NumElementsViewModel
    Implements INotifyPropertyChanged, IDataErrorInfo

    Private m_ds As ISHDataSource

    ''' <summary>
    ''' Loaded by ReadSetConfig and Nothing until a document supplies one; selection handling and
    ''' the save command are gated on it.
    ''' </summary>
    Private m_Config As PropertyPublishConfig

    ''' <summary>
    ''' The constructor adds one strategy and selects it, so SelectedStrategy is set unless a
    ''' binding clears it.
    ''' </summary>
    Private m_Strategies As New List(Of INumElementsStrategy)
    Private m_SelectedStrategy As INumElementsStrategy

    Private m_IsElementNumberingEnabled As Boolean = False

    ''' <summary>
    ''' Master switch: while False, SelectedGraphElementsChanged and ExternalDraw return at once.
    ''' </summary>
    Public Property IsElementNumberingEnabled As Boolean
        Get
            Return m_IsElementNumberingEnabled
        End Get
        Set(value As Boolean)
            m_IsElementNumberingEnabled = value
            OnPropertyChanged("IsElementNumberingEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Registers the built-in strategy and selects it; Config is not read here but on the first
    ''' selection change or document change.
    ''' </summary>
    Public Sub New(ds As ISHDataSource)
        m_ds = ds

        ' Strategie(n) hinzufügen...
        Strategies.Add(New NumElementsStrategy01)

        SelectedStrategy = Strategies(0)
    End Sub

    Public ReadOnly Property Strategies As List(Of INumElementsStrategy)
        Get
            Return m_Strategies
        End Get
    End Property

    ''' <summary>
    ''' The setter raises no PropertyChanged and does not hand Config to the new strategy; only
    ''' ReadSetConfig assigns the strategy's Config.
    ''' </summary>
    Public Property SelectedStrategy As INumElementsStrategy
        Get
            Return m_SelectedStrategy
        End Get
        Set(value As INumElementsStrategy)
            m_SelectedStrategy = value
        End Set
    End Property

    Public Property Config As PropertyPublishConfig
        Get
            Return m_Config
        End Get
        Set(value As PropertyPublishConfig)
            m_Config = value
            OnPropertyChanged("Config")
        End Set
    End Property

    Private m_IsNumbering As Boolean

    ''' <summary>
    ''' True between Start and Finish/Abort; switches SelectedGraphElementsChanged from loading the
    ''' list to assigning numbers and drives the button caption.
    ''' </summary>
    Public Property IsNumbering As Boolean
        Get
            Return m_IsNumbering
        End Get
        Set(value As Boolean)
            m_IsNumbering = value
            OnPropertyChanged("IsNumbering")
        End Set
    End Property

    Private m_CurrentNumber As Integer?
    ''' <summary>
    ''' Next number to hand out while numbering; nullable so the bound field can be empty, which the
    ''' validation indexer reports as an error.
    ''' </summary>
    Public Property CurrentNumber As Integer?
        Get
            Return m_CurrentNumber
        End Get
        Set(value As Integer?)
            m_CurrentNumber = value
            OnPropertyChanged("CurrentNumber")
        End Set
    End Property

    Private m_NumberableList As List(Of NumberableElement)

    ''' <summary>
    ''' Replacing the list rebuilds the default collection view sorted by NumberStr, so the
    ''' displayed order follows the text form of the number; Nothing clears the view as well. Both
    ''' names are raised because NumberableListView has no setter of its own.
    ''' </summary>
    Public Property NumberableList As List(Of NumberableElement)
        Get
            Return m_NumberableList
        End Get
        Set(value As List(Of NumberableElement))
            m_NumberableList = value
            If value IsNot Nothing Then
                m_NumberableListView = CollectionViewSource.GetDefaultView(value)
                m_NumberableListView.SortDescriptions.Add(New SortDescription("NumberStr", ListSortDirection.Ascending))
                m_NumberableListView.Refresh()
            Else
                m_NumberableListView = Nothing
            End If
            OnPropertyChanged("NumberableList")
            OnPropertyChanged("NumberableListView")
            If m_NumberableListView IsNot Nothing Then
                m_NumberableListView.SortDescriptions.Add(New SortDescription("NumberStr", ListSortDirection.Ascending))
                m_NumberableListView.Refresh()
            End If
        End Set
    End Property

    Private m_NumberableListView As CollectionView

    Public ReadOnly Property NumberableListView As CollectionView
        Get
            Return m_NumberableListView
        End Get
    End Property

    Private m_SelectedNumberableItem As NumberableElement

    ''' <summary>
    ''' Changing the single selection re-queries the commands, since move, go-to and connect depend
    ''' on it.
    ''' </summary>
    Public Property SelectedNumberableItem As NumberableElement
        Get
            Return m_SelectedNumberableItem
        End Get
        Set(value As NumberableElement)
            m_SelectedNumberableItem = value
            OnPropertyChanged("SelectedNumberableItem")
            CommandConnectToRv.RaiseCanExecuteChanged()
            RaiseCommandExecuteChanged()
        End Set
    End Property

    Private m_SelectedNumberableItems As List(Of NumberableElement)

    ''' <summary>
    ''' Multi-selection that the set-count, reset and connect/disconnect commands act on.
    ''' </summary>
    Public Property SelectedNumberableItems As List(Of NumberableElement)
        Get
            Return m_SelectedNumberableItems
        End Get
        Set(value As List(Of NumberableElement))
            m_SelectedNumberableItems = value
            OnPropertyChanged("SelectedNumberableItems")
            CommandConnectToRv.RaiseCanExecuteChanged()
            RaiseCommandExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Default overlay colour for numbered elements; ReadSetConfig replaces it when the config
    ''' holds a non-empty value.
    ''' </summary>
    Private m_ExtDrawColorSorted As System.Windows.Media.Color = System.Windows.Media.Colors.Magenta

    ''' <summary>
    ''' Writing the colour also stores it in Config as #AARRGGBB text, so a later save keeps the
    ''' choice; before a config is loaded only the field changes.
    ''' </summary>
    Public Property ExtDrawColorSorted As System.Windows.Media.Color
        Get
            Return m_ExtDrawColorSorted
        End Get
        Set(value As System.Windows.Media.Color)
            m_ExtDrawColorSorted = value
            If Config IsNot Nothing Then
                Config.NumElementsHighlightColorSorted = MediaColorToHexString(m_ExtDrawColorSorted)
            End If
            OnPropertyChanged("ExtDrawColorSorted")
        End Set
    End Property

    ''' <summary>
    ''' Default overlay colour for entries without a number; handled the same way as the sorted
    ''' colour.
    ''' </summary>
    Private m_ExtDrawColorUnSorted As System.Windows.Media.Color = System.Windows.Media.Colors.Orange

    Public Property ExtDrawColorUnSorted As System.Windows.Media.Color
        Get
            Return m_ExtDrawColorUnSorted
        End Get
        Set(value As System.Windows.Media.Color)
            m_ExtDrawColorUnSorted = value
            If Config IsNot Nothing Then
                Config.NumElementsHighlightColorUnSorted = MediaColorToHexString(m_ExtDrawColorUnSorted)
            End If
            OnPropertyChanged("ExtDrawColorUnSorted")
        End Set
    End Property

    ''' <summary>
    ''' Entry point for graph selection. When idle it rebuilds NumberableList from the first
    ''' selected element, or clears it if the strategy rejects that element. While numbering it
    ''' finds the entry whose element has the same Name as the clicked one and, if that entry has no
    ''' number yet, gives it CurrentNumber and advances CurrentNumber; an entry that already has a
    ''' number is left alone, so clicking it twice does not renumber it.
    ''' </summary>
    Public Sub SelectedGraphElementsChanged(elements As ISH.ISHCollections.ISHHashArrayList, doc As XMLDoc)
        If Not IsElementNumberingEnabled Then Return

        ' Config is loaded on first use, so the strategy has its Config before any list is built.
        If Config Is Nothing Then
            ReadSetConfig(doc)
        End If

        ' With a null collection `?.` yields Nothing, which the If treats as False, so a null or
        ' empty selection goes straight to the command refresh.
        If elements?.Count > 0 AndAlso Config IsNot Nothing Then
            If SelectedStrategy Is Nothing Then Return
            Dim element = DirectCast(elements(0), ISHGBase)   ' Das erste Element, das wir uns skurrilerweise immer rauspicken wenn nicht 1 selektiert ist...
            If Not IsNumbering Then
                If Me("CurrentNumber") <> String.Empty Then Exit Sub   ' Fehler beim validieren...
                If SelectedStrategy.IsElementNumberable(element) Then
                    NumberableList = SelectedStrategy.GetNumberableElements(element)
                Else
                    NumberableList = Nothing
                End If
            Else
                ' Numbers are only assigned while CurrentNumber passes validation, that is, it has
                ' a value greater than the highest number already in the list.
                If Me("CurrentNumber") = String.Empty Then
                    ' Entries are matched by element Name, and the first matching entry decides.
                    For Each elem In NumberableList
                        If elem.Element.Name = element.Name Then
                            If elem.NumberInt IsNot Nothing Then
                                ' Wurde schon bearbeitet, ergo Nothing.
                                Exit For
                            Else
                                ' Passes the whole list, the number and Count (1 when Nothing) to
                                ' the strategy. Example: with CurrentNumber 5 the clicked entry is
                                ' updated with 5, the view re-sorts, and CurrentNumber becomes 6.
                                SelectedStrategy.UpdateNumberableElement(elem, NumberableList, CurrentNumber, If(elem.Count, 1))
                                NumberableListView.Refresh()
                                CurrentNumber += 1
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' Runs even when nothing was selected, so command states follow the possibly changed list.
        RaiseCommandExecuteChanged()
    End Sub

    ''' <summary>
    ''' A document change always rereads the config and replaces any previous one.
    ''' </summary>
    Public Sub XMLDocChanged(doc As XMLDoc)
        ReadSetConfig(doc)
    End Sub

    ''' <summary>
    ''' Overlay painter, active only in overlay mode 0 while a list exists. Entries without a number
    ''' get an ellipse in the unsorted colour. Numbered entries are taken in NumberInt order and
    ''' drawn as a chain: each consecutive pair is joined by a wire and labelled, and an entry
    ''' linked to an Rv element is wired to that element instead.
    ''' </summary>
    Public Sub ExternalDraw(e As ISHDocuments.ExternalDrawObjectsEventArgs)
        If Not IsElementNumberingEnabled Then Return
        If e.OverlayDrawMode <> 0 Then Return
        If NumberableList Is Nothing Then Return

        Dim doc = XMLDoc.CurrentXMLDoc.GraphDoc

        ' Ordered numerically by NumberInt, not by the text sort of the view, so wires follow
        ' numeric order.
        Dim sorted As List(Of NumberableElement) = (From elem In NumberableList Where elem.NumberInt IsNot Nothing Order By elem.NumberInt).ToList
        Dim unsorted As List(Of NumberableElement) = (From elem In NumberableList Where elem.NumberInt Is Nothing).ToList

        Dim cSorted = MediaColorToDrawingColor(m_ExtDrawColorSorted)
        Dim cUnSorted = MediaColorToDrawingColor(m_ExtDrawColorUnSorted)

        Dim penSorted = New Pen(cSorted, 3)
        Dim penUnSorted = New Pen(cUnSorted, 3)

        Dim font = New Font("Arial", 14)

        ' Positions come from the document's device transforms, so the current transform is saved,
        ' reset for drawing and restored at the end.
        Dim matrix = e.Graphics.Transform.Clone()
        e.Graphics.ResetTransform()

        For i = 0 To unsorted.Count - 1
            HighlightElement(e.Graphics, doc, penUnSorted, unsorted(i).Element)
        Next

        ' A single numbered entry forms no pair for the loop below, so it is highlighted and
        ' labelled here; with two or more entries the loop handles index 0.
        If sorted.Count = 1 Then
            HighlightElement(e.Graphics, doc, penSorted, sorted(0).Element)
            Dim element As ISHGGroupInstance = sorted(0).Element
            AnnotateElement(e.Graphics, font, sorted(0), doc.TransformPointWithRotation(element))

            If IsConnectedToRv(sorted(0)) Then
                Dim lp1, lp2 As PointF
                DrawWire(doc, e.Graphics, penSorted, sorted(0).RvElement, element, lp1, lp2)
            End If
        End If

        ' Walks consecutive pairs: numbers 1, 2, 3 give pairs (1,2) and (2,3), so a middle entry
        ' can be labelled at both of its wire ends.
        For i = 0 To sorted.Count - 2
            Dim e1 = sorted(i)
            Dim e2 = sorted(i + 1)

            ' Entries must hold ISHGGroupInstance elements; DirectCast throws otherwise.
            Dim p1 As ISHGGroupInstance = DirectCast(sorted(i).Element, ISHGGroupInstance)
            Dim p2 As ISHGGroupInstance = DirectCast(sorted(i + 1).Element, ISHGGroupInstance)

            Dim c1 As Boolean = IsConnectedToRv(sorted(i))
            Dim c2 As Boolean = IsConnectedToRv(sorted(i + 1))

            ' The first entry, when not Rv-connected, is highlighted and labelled at its own
            ' position; later unconnected entries are circled by DrawWire instead.
            If Not c1 AndAlso i = 0 Then
                HighlightElement(e.Graphics, doc, penSorted, sorted(0).Element)
                AnnotateElement(e.Graphics, font, sorted(i), doc.TransformPointWithRotation(p1))
            End If

            Dim lp1, lp2 As PointF

            ' First connected, second not: wire from the Rv element to the first, labelled at the
            ' first's end, then a wire from the first to the second, with the second labelled at
            ' its end.
            If c1 AndAlso Not c2 Then
                DrawWire(doc, e.Graphics, penSorted, sorted(i).RvElement, p1, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i), lp2)

                DrawWire(doc, e.Graphics, penSorted, p1, p2, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i + 1), lp2)

            ElseIf Not c1 AndAlso Not c2 Then
                ' Neither connected: one wire between the pair, each entry labelled at its own end
                ' point.
                DrawWire(doc, e.Graphics, penSorted, p1, p2, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i), lp1)
                AnnotateElement(e.Graphics, font, sorted(i + 1), lp2)

            ElseIf c1 AndAlso c2 Then
                ' Both connected: each gets a wire from its own Rv element, and no wire runs
                ' between them.
                DrawWire(doc, e.Graphics, penSorted, e1.RvElement, p1, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i), lp2)

                DrawWire(doc, e.Graphics, penSorted, e2.RvElement, p2, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i + 1), lp2)

            ElseIf Not c1 AndAlso c2 Then
                ' Only the second connected: it is wired to its Rv element, while the first was
                ' already drawn as the previous pair's second or at i = 0.
                DrawWire(doc, e.Graphics, penSorted, e2.RvElement, p2, lp1, lp2)
                AnnotateElement(e.Graphics, font, sorted(i + 1), lp2)

            End If
        Next

        ' Restores the caller's transform before disposing the GDI+ objects created for this pass.
        e.Graphics.Transform = matrix
        penSorted.Dispose()
        penUnSorted.Dispose()
        font.Dispose()
        matrix.Dispose()

    End Sub

    ''' <summary>
    ''' Packs the channels into one ARGB Int32; e.g. A=255, R=0, G=128, B=255 gives &amp;HFF0080FF.
    ''' </summary>
    Private Function MediaColorToDrawingColor(c As System.Windows.Media.Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(CInt(c.A) << 24 Or CInt(c.R) << 16 Or CInt(c.G) << 8 Or CInt(c.B))
    End Function

    ''' <summary>
    ''' Formats as #AARRGGBB, e.g. opaque orange (255, 255, 165, 0) gives #FFFFA500, which
    ''' ColorConverter in ReadSetConfig parses back.
    ''' </summary>
    Private Function MediaColorToHexString(c As System.Windows.Media.Color) As String
        Return "#" + c.A.ToString("X2") + c.R.ToString("X2") + c.G.ToString("X2") + c.B.ToString("X2")
    End Function

    ''' <summary>
    ''' Circles both elements and draws a line between the circle edges rather than between the
    ''' centres. The ByRef points return those edge points so callers can put labels there; if
    ''' either element is Nothing, nothing is drawn and the points keep their previous values.
    ''' </summary>
    Private Sub DrawWire(doc As ISHDocuments.ISHGDocument, g As Graphics, pen As Pen, e1 As ISHGGroupInstance, e2 As ISHGGroupInstance, ByRef lp1 As PointF, ByRef lp2 As PointF)
        If e1 Is Nothing OrElse e2 Is Nothing Then Return

        Dim p1 As PointF = XMLDoc.CurrentXMLDoc.GraphDoc.TransformPointWithRotation(e1)
        Dim p2 As PointF = XMLDoc.CurrentXMLDoc.GraphDoc.TransformPointWithRotation(e2)

        ' One angle from each end toward the other, so each end point is moved along the line
        ' toward the opposite element.
        Dim angle1 As Double = ISH.ISH2DEngine.Math.Math.AngleFromXAxisPointF(p1, p2)
        Dim angle2 As Double = ISH.ISH2DEngine.Math.Math.AngleFromXAxisPointF(p2, p1)
        Dim element1 = ExtendsPointsToSize(doc, e1.Extends)
        Dim element2 = ExtendsPointsToSize(doc, e2.Extends)

        ' The circles are 20% larger than the element's extent; e.g. a 50×30 box gives a 60×36
        ' ellipse.
        element1.Width = element1.Width * 1.2
        element1.Height = element1.Height * 1.2
        element2.Width = element2.Width * 1.2
        element2.Height = element2.Height * 1.2

        Dim circle1 As New RectangleF(element1.X - element1.Width / 2, element1.Y - element1.Height / 2, element1.Width, element1.Height)
        Dim circle2 As New RectangleF(element2.X - element2.Width / 2, element2.Y - element2.Height / 2, element2.Width, element2.Height)

        g.DrawEllipse(pen, circle1)
        g.DrawEllipse(pen, circle2)
        ' Linienendpunkte ermitteln...
        lp1.X = p1.X + (element1.Width / 2 * System.Math.Cos(angle1))
        lp1.Y = p1.Y + (element1.Height / 2 * System.Math.Sin(angle1))
        lp2.X = p2.X + (element2.Width / 2 * System.Math.Cos(angle2))
        lp2.Y = p2.Y + (element2.Height / 2 * System.Math.Sin(angle2))

        ' The end points lie at half the scaled width·cos and half the scaled height·sin from each
        ' element's transformed point; e.g. angle 0 with a scaled width of 60 puts the end 30
        ' units to the right.
        g.DrawLine(pen, lp1, lp2)
    End Sub

    ''' <summary>
    ''' Writes NumberInt in black on a white box sized to the text, with the box's top-left corner
    ''' at the given point.
    ''' </summary>
    Private Sub AnnotateElement(g As Graphics, font As Font, element As NumberableElement, point As PointF)
        Dim size As SizeF

        size = g.MeasureString(element.NumberInt.ToString, font)

        g.FillRectangle(Brushes.White, New RectangleF(point, size))

        g.DrawString(element.NumberInt.ToString, font, Brushes.Black, point)
    End Sub

    ''' <summary>
    ''' Transforms the extent points to device space and takes corners 1 and 3 as opposite corners.
    ''' The returned X/Y are the centre, not the top-left, and width/height are absolute, so callers
    ''' offset by half the size.
    ''' </summary>
    Private Function ExtendsPointsToSize(doc As ISHDocuments.ISHGDocument, p() As ISH.ISHGeometrics.ISHPoint) As RectangleF
        Dim devExtends = doc.TransformPointsWithRotation(p)
        Dim width = devExtends(3).X - devExtends(1).X
        Dim height = devExtends(3).Y - devExtends(1).Y
        Dim center As New PointF((devExtends(1).X + width / 2), (devExtends(1).Y + height / 2))
        Return New RectangleF(center.X, center.Y, System.Math.Abs(width), System.Math.Abs(height))
    End Function

    ''' <summary>
    ''' Connected means both a non-empty stored link value and a resolved Rv element; either one
    ''' alone counts as not connected.
    ''' </summary>
    Private Function IsConnectedToRv(element As NumberableElement) As Boolean
        Return element.ConnectedToRV <> String.Empty AndAlso element.RvElement IsNot Nothing
    End Function

    ''' <summary>
    ''' Draws an ellipse 20% larger than the element's extent and a 6-pixel dot at its centre. The
    ''' extent points are transformed without rotation and then rotated by -Rotation about
    ''' RotationNullPoint, unlike DrawWire, which uses the rotation-aware transforms.
    ''' </summary>
    Private Sub HighlightElement(g As Graphics, doc As ISHDocuments.ISHGDocument, pen As Pen, element As ISHGGroupInstance)
        ' Element highlighten...
        ' Der "Punkt" in der Box

        Dim ePoint As PointF = XMLDoc.CurrentXMLDoc.GraphDoc.TransformPoint(element)

        Dim width, height As Single
        Dim p(1) As PointF
        Dim devExtends() As PointF = doc.TransformPoints(element.Extends)

        ePoint = doc.RotatePoint(doc.RotationNullPoint, ISH.ISHGeometrics.ISHPoint.FromPointF(ePoint), -doc.Rotation).ToPointF

        For i As Integer = 0 To devExtends.Length - 1
            devExtends(i) = doc.RotatePoint(doc.RotationNullPoint, ISH.ISHGeometrics.ISHPoint.FromPointF(devExtends(i)), -doc.Rotation).ToPointF
        Next

        p(0) = devExtends(1) ' untere linke Ecke der Umrandung
        p(1) = devExtends(3) ' obere rechte Ecke der Umrandung
        width = p(1).X - p(0).X ' Breite unseres Rechtecks
        height = p(1).Y - p(0).Y ' Höhe unseres Rechtecks

        ' Centre of the corner-1/corner-3 box, taken before scaling so the enlarged ellipse stays
        ' centred on it.
        Dim ep = New PointF(p(0).X + width / 2, p(0).Y + height / 2)

        width = width * 1.2
        height = height * 1.2

        g.DrawEllipse(Pens.Pink, ep.X - 3, ep.Y - 3, 6, 6)

        Dim circle As New RectangleF(ep.X - width / 2, ep.Y - height / 2, width, height)

        g.DrawEllipse(pen, circle)
    End Sub

    ''' <summary>
    ''' Replaces Config from the document and hands it to the selected strategy. Stored colours go
    ''' through the colour properties, which write them back into Config in #AARRGGBB form. A parse
    ''' failure is logged, and any colour after it is not applied.
    ''' </summary>
    Private Sub ReadSetConfig(doc As XMLDoc)
        Config = PropertyPublishConfig.GetConfig(doc)

        If SelectedStrategy IsNot Nothing Then
            SelectedStrategy.Config = Config
        End If
        Try
            If Config IsNot Nothing Then
                If Config.NumElementsHighlightColorSorted <> String.Empty Then
                    ExtDrawColorSorted = System.Windows.Media.ColorConverter.ConvertFromString(m_Config.NumElementsHighlightColorSorted)
                End If
                If Config.NumElementsHighlightColorUnSorted <> String.Empty Then
                    ExtDrawColorUnSorted = System.Windows.Media.ColorConverter.ConvertFromString(m_Config.NumElementsHighlightColorUnSorted)
                End If
            End If
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(NumElementsViewModel), "Fehler beim auslesen der Farbkonfiguration.", ex)
        End Try
    End Sub

#Region "Commands"

    ''' <summary>
    ''' The caption follows IsNumbering; with no setter, its change is raised explicitly after
    ''' start, stop and abort.
    ''' </summary>
    Public ReadOnly Property StartStopButtonContent As String
        Get
            If Not IsNumbering Then
                Return "Start"
            Else
                Return "Fertig"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each command pairs an action with a CanExecute predicate; Prism re-queries the predicate
    ''' only when RaiseCanExecuteChanged is called.
    ''' </summary>
    Private ReadOnly _CommandMoveUp As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnMoveUp, AddressOf OnCanMoveUp)

    Public ReadOnly Property CommandMoveUp As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandMoveUp
        End Get
    End Property

    Private ReadOnly _CommandMoveDown As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnMoveDown, AddressOf OnCanMoveDown)

    Public ReadOnly Property CommandMoveDown As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandMoveDown
        End Get
    End Property

    Private ReadOnly _CommandStartStopNumbering As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnStartStopNumbering, AddressOf OnCanStartStopNumbering)

    Public ReadOnly Property CommandStartStopNumbering As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandStartStopNumbering
        End Get
    End Property

    Private ReadOnly _CommandAbortNumbering As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnAbortNumbering, AddressOf OnCanAbortNumbering)

    Public ReadOnly Property CommandAbortNumbering As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandAbortNumbering
        End Get
    End Property

    Private ReadOnly _CommandGoToElement As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnGoToElement, AddressOf OnCanGoToElement)

    Public ReadOnly Property CommandGoToElement As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandGoToElement
        End Get
    End Property

    Private ReadOnly _CommandSetElementCount As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnSetElementCount, AddressOf OnCanSetElementCount)

    Public ReadOnly Property CommandSetElementCount As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandSetElementCount
        End Get
    End Property

    Private ReadOnly _CommandConnectToRv As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnConnectToRv, AddressOf OnCanConnectToRv)

    Public ReadOnly Property CommandConnectToRv As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandConnectToRv
        End Get
    End Property

    Private ReadOnly _CommandResetNumber As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnResetNumber, AddressOf OnCanResetNumber)

    Public ReadOnly Property CommandResetNumber As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandResetNumber
        End Get
    End Property

    Private ReadOnly _CommandSaveConfig As New Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)(AddressOf OnSaveConfig, AddressOf OnCanSaveConfig)

    Public ReadOnly Property CommandSaveConfig As Microsoft.Practices.Prism.Commands.DelegateCommand(Of Object)
        Get
            Return _CommandSaveConfig
        End Get
    End Property

    ''' <summary>
    ''' Move up needs a numbered item above 1, so the result stays at least 1.
    ''' </summary>
    Private Function OnCanMoveUp(param As Object) As Boolean
        If SelectedNumberableItem IsNot Nothing AndAlso SelectedNumberableItem.NumberInt IsNot Nothing AndAlso SelectedNumberableItem.NumberInt > 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Moves the item one number lower and keeps its count, then refreshes the list view, the
    ''' command states and the drawing view.
    ''' </summary>
    Private Sub OnMoveUp(param As Object)
        Dim newNumber As Integer = SelectedNumberableItem.NumberInt - 1
        Dim count As Integer = If(SelectedNumberableItem.Count, 1)
        SelectedStrategy.UpdateNumberableElement(SelectedNumberableItem, NumberableList, newNumber, count)
        NumberableListView.Refresh()
        RaiseCommandExecuteChanged()

        PlugInManager.Instance.RefreshDWFView()
    End Sub

    ''' <summary>
    ''' Allowed while the item's last number (NumberInt + Count − 1) is below the list maximum; e.g.
    ''' an item at 4 with Count 2 covers 4–5 and can move only if the maximum is 6 or more. A
    ''' Nothing Count makes the sum Nothing and the test False.
    ''' </summary>
    Private Function OnCanMoveDown(param As Object) As Boolean
        If SelectedNumberableItem IsNot Nothing AndAlso SelectedNumberableItem.NumberInt IsNot Nothing Then
            Dim maxNumber As Integer? = SelectedStrategy.GetMaxNumber(NumberableList)
            If SelectedNumberableItem.NumberInt + SelectedNumberableItem.Count - 1 < maxNumber Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub OnMoveDown(param As Object)
        Dim newNumber As Integer = SelectedNumberableItem.NumberInt + 1
        Dim count As Integer = If(SelectedNumberableItem.Count, 1)
        SelectedStrategy.UpdateNumberableElement(SelectedNumberableItem, NumberableList, newNumber, count)
        NumberableListView.Refresh()
        RaiseCommandExecuteChanged()

        PlugInManager.Instance.RefreshDWFView()
    End Sub

    ''' <summary>
    ''' Start needs a loaded list; Finish is always available while numbering.
    ''' </summary>
    Private Function OnCanStartStopNumbering(param As Object) As Boolean
        If (Not IsNumbering AndAlso NumberableList IsNot Nothing) OrElse IsNumbering Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finish writes the list through the strategy, clears it, re-enables graph editing and
    ''' republishes through the provider when it is present. Start needs an active markup; it seeds
    ''' CurrentNumber, disables graph editing and clears the graph selection so the next click
    ''' numbers an element.
    ''' </summary>
    Private Sub OnStartStopNumbering(param As Object)

        If IsNumbering Then
            ' Fertig
            SelectedStrategy.WriteNumberableList(NumberableList)
            IsNumbering = Not IsNumbering
            NumberableList = Nothing
            XMLDoc.CurrentXMLDoc.GraphDoc.GraphEditmodeDisabled = False
            RaiseCommandExecuteChanged()
            If PlugInManager.Instance.ElementsDataProviders.ContainsKey("KMToolsData") Then
                PlugInManager.Instance.ElementsDataProviders("KMToolsData").PublishAll(XMLDoc.CurrentXMLDoc)
            End If
        Else
            ' Start
            If Not Markup.Core.Markup.Instance.MarkupActive Then
                MsgBox("Es ist kein Markup aktiv, bitte erstellen Sie zuerst einen Markupvorgang.", MsgBoxStyle.Information, "Nummerieren...")
            Else
                ' One past the highest existing number: numbers up to 7 give 8, and no numbers
                ' give 1.
                Dim maxNumber As Integer? = SelectedStrategy.GetMaxNumber(NumberableList)
                CurrentNumber = If(maxNumber, 0) + 1

                IsNumbering = Not IsNumbering
                XMLDoc.CurrentXMLDoc.GraphDoc.GraphEditmodeDisabled = True
                XMLDoc.CurrentXMLDoc.GraphDoc.DeselectObjects()
                RaiseCommandExecuteChanged()
            End If
        End If
        OnPropertyChanged("StartStopButtonContent")
    End Sub

    Private Function OnCanAbortNumbering(param As Object) As Boolean
        Return IsNumbering
    End Function

    ''' <summary>
    ''' Leaves numbering without calling WriteNumberableList, then clears the list and unlocks graph
    ''' editing.
    ''' </summary>
    Private Sub OnAbortNumbering(param As Object)
        IsNumbering = False
        NumberableList = Nothing
        RaiseCommandExecuteChanged()
        XMLDoc.CurrentXMLDoc.GraphDoc.GraphEditmodeDisabled = False
        OnPropertyChanged("StartStopButtonContent")
        PlugInManager.Instance.RefreshDWFView()
    End Sub

    Private Function OnCanGoToElement(param As Object) As Boolean
        Return SelectedNumberableItem IsNot Nothing
    End Function

    Private Sub OnGoToElement(param As Object)
        PlugInManager.Instance.ZoomOnElement(SelectedNumberableItem.Element)
    End Sub

    ''' <summary>
    ''' Needs numbering mode and a selection in which every item already has a number.
    ''' </summary>
    Private Function OnCanSetElementCount(param As Object) As Boolean
        If Not IsNumbering OrElse SelectedNumberableItems Is Nothing Then Return False
        For Each e In SelectedNumberableItems
            If e.NumberInt Is Nothing Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The count comes from the command parameter when it parses as UInt32, otherwise from an input
    ''' box that defaults to 1; an unparsable or cancelled entry does nothing. Items that already
    ''' have that count are skipped.
    ''' </summary>
    Private Sub OnSetElementCount(param As Object)
        Dim count As UInt32 = 0
        Dim result As Boolean

        result = True
        If Not UInt32.TryParse(param, count) Then
            If Not UInt32.TryParse(InputBox("Bitte geben Sie eine Anzahl ein:", "Anzahl...", "1"), count) Then
                result = False
            End If
        End If

        If result Then
            For Each e In SelectedNumberableItems
                If e.Count IsNot Nothing AndAlso e.Count = count Then
                    ' Kein Update der StkNr...
                Else
                    ' Update strategy for the selected elements...
                    SelectedStrategy.UpdateNumberableElement(e, NumberableList, e.NumberInt.Value, count)
                    ' Recomputed after each update, so the next click continues after the highest
                    ' number, including the changed entry.
                    CurrentNumber = SelectedStrategy.GetMaxNumber(NumberableList) + 1
                End If
            Next
            NumberableListView.Refresh()
            PlugInManager.Instance.RefreshDWFView()
        End If
    End Sub

    ''' <summary>
    ''' Needs numbering mode and a non-empty selection in which every item has a number.
    ''' </summary>
    Private Function OnCanResetNumber(param As Object) As Boolean
        If IsNumbering Then
            If SelectedNumberableItems?.Count > 0 Then
                For Each item As NumberableElement In SelectedNumberableItems
                    If item.NumberInt Is Nothing Then Return False
                Next
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Clears each number through the strategy, then re-derives StkNr, NumberStr, NumberInt, Count
    ''' and the Rv link from the element's attached graph node values through Config and the
    ''' strategy.
    ''' </summary>
    Private Sub OnResetNumber(param As Object)
        For Each e In SelectedNumberableItems
            SelectedStrategy.UpdateNumberableElement(e, NumberableList, Nothing, Nothing)
            Dim th = DirectCast(e.Element.AttachedObjects, ISHGraphNode).ThemeFieldValues
            e.StkNr = Config.GetSTKNR(th)
            e.NumberStr = SelectedStrategy.GetNumberStr(e.StkNr)
            e.NumberInt = SelectedStrategy.GetNumberInt(e.StkNr)
            e.Count = SelectedStrategy.GetRangeCount(e.StkNr)
            ' The Rv link is reread only when an attribute name is configured and the element has
            ' an attached node.
            If Config?.NumElementsRvConnectionAttributeName <> String.Empty AndAlso e.Element.AttachedObjects IsNot Nothing Then
                Dim node = CType(e.Element.AttachedObjects, ISHGraphNode)
                e.ConnectedToRV = node.ThemeFieldValColl(Config.NumElementsRvConnectionAttributeName)
            End If
        Next
        PlugInManager.Instance.RefreshDWFView()
    End Sub

    ''' <summary>
    ''' The string parameter "CLEAR" selects disconnect mode, enabled only if every selected item is
    ''' connected. Otherwise connecting is enabled only if every item has an Rv element and none is
    ''' connected yet.
    ''' </summary>
    Private Function OnCanConnectToRv(param As Object)
        If Not IsNumbering OrElse SelectedNumberableItems Is Nothing Then Return False

        If TypeOf param Is String AndAlso param = "CLEAR" Then
            For Each e In SelectedNumberableItems
                If Not IsConnectedToRv(e) Then Return False
            Next
            Return True
        Else
            For Each e In SelectedNumberableItems
                If e.RvElement Is Nothing OrElse IsConnectedToRv(e) Then Return False
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the same CLEAR/connect split; an exception from the strategy is shown to the user and
    ''' stops the remaining items.
    ''' </summary>
    Private Sub OnConnectToRv(param As Object)
        Try
            If TypeOf param Is String AndAlso param = "CLEAR" Then
                For Each e In SelectedNumberableItems
                    SelectedStrategy.DisconnectFromRV(e)
                Next
            Else
                For Each e In SelectedNumberableItems
                    SelectedStrategy.ConnectToRV(e)
                Next
            End If
            RaiseCommandExecuteChanged()
            PlugInManager.Instance.RefreshDWFView()
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(NumElementsViewModel), ex.Message, ex)
        End Try
    End Sub

    Private Function OnCanSaveConfig(param As Object)
        Return Config IsNot Nothing
    End Function

    ''' <summary>
    ''' Saves Config into the current document; errors are logged and shown instead of propagating.
    ''' </summary>
    Private Sub OnSaveConfig(param As Object)
        Try
            PropertyPublishConfig.SaveConfig(XMLDoc.CurrentXMLDoc, Config)
            RaiseCommandExecuteChanged()
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(NumElementsViewModel), "Fehler beim speichern der Konfiguration.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Re-queries CanExecute of every command; call it after any change to selection, list, numbers
    ''' or IsNumbering.
    ''' </summary>
    Private Sub RaiseCommandExecuteChanged()
        CommandMoveUp.RaiseCanExecuteChanged()
        CommandMoveDown.RaiseCanExecuteChanged()
        CommandStartStopNumbering.RaiseCanExecuteChanged()
        CommandAbortNumbering.RaiseCanExecuteChanged()
        CommandGoToElement.RaiseCanExecuteChanged()
        CommandSetElementCount.RaiseCanExecuteChanged()
        CommandConnectToRv.RaiseCanExecuteChanged()
        CommandSaveConfig.RaiseCanExecuteChanged()
        CommandResetNumber.RaiseCanExecuteChanged()
    End Sub

#End Region

#Region "INotifyPropertyChanged Member"


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub


#End Region


#Region "IDataErrorInfo..."

    ''' <summary>
    ''' Only CurrentNumber, matched case-insensitively, is validated, and only while numbering: it
    ''' must have a value greater than the list's highest number. With a maximum of 7, a value of 7
    ''' returns an error and 8 returns String.Empty.
    ''' </summary>
    Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            ' Exceptions during validation are logged and treated as valid, with an empty message.
            Try
                If columnName.ToLower = "CurrentNumber".ToLower Then
                    If IsNumbering Then
                        Dim maxNumber = SelectedStrategy.GetMaxNumber(NumberableList)
                        If CurrentNumber Is Nothing OrElse CurrentNumber < Nothing Then
                            Return "Nächste Nummer muß einen Wert haben."
                        End If
                        If maxNumber IsNot Nothing AndAlso CurrentNumber <= maxNumber Then
                            Return "Nächste Nummer muß einen Wert haben der größer als die höchste vorkommende Nummer (" + maxNumber.ToString + ") ist."
                        End If
                    End If
                End If
            Catch ex As Exception
                ISH.LogHandler.ShowError(GetType(NumElementsViewModel), "Fehler beim validieren der aktuellen Eigenschaften.", ex)
            End Try
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' No object-level error is reported; validation is per property only.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return String.Empty
        End Get
    End Property


#End Region


End Class
