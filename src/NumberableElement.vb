Imports System.ComponentModel
Imports ISH.ISH2DEngine.ISHGraphObjects

''' <summary>
''' Element das nummeriert werden soll
''' </summary>
Public Class NumberableElement
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Erzeugt ein neues NumberableElement
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Erzeugt ein neues NumberableElement mit den initialen Werten
    ''' </summary>
    Public Sub New(element As ISHGBase, stkNr As String, numberStr As String, numberInt As Integer?)
        ' These go through the setters and raise PropertyChanged, which reaches no handler while
        ' the object is still being built.
        Me.Element = element
        Me.StkNr = stkNr
        Me.NumberStr = numberStr
        Me.NumberInt = numberInt
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(name As String)
        ' With no subscribers RaiseEvent does nothing. The name must match the property name
        ' exactly, or the view does not refresh that binding.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Private m_Element As ISHGBase
    ''' <summary>
    ''' Element, auf das das NumberableElement referenziert
    ''' </summary>
    Public Property Element As ISHGBase
        Get
            Return m_Element
        End Get
        Set
            m_Element = Value
            OnPropertyChanged("Element")
        End Set
    End Property

    Private m_RvElement As ISHGBase
    ''' <summary>
    ''' RV-Layouterlement, durch das das NumberableElement verdeckt wird
    ''' </summary>
    Public Property RvElement As ISHGBase
        Get
            Return m_RvElement
        End Get
        Set
            m_RvElement = Value
            OnPropertyChanged("RvElement")
        End Set
    End Property

    Private m_RvElementName As String
    ''' <summary>
    ''' Name des RV-Layouterlements, durch das das NumberableElement verdeckt wird
    ''' </summary>
    Public Property RvElementName As String
        Get
            Return m_RvElementName
        End Get
        Set
            m_RvElementName = Value
            OnPropertyChanged("RvElementName")
        End Set
    End Property

    Private m_StkNr As String
    ''' <summary>
    ''' StkNr
    ''' </summary>
    Public Property StkNr As String
        Get
            Return m_StkNr
        End Get
        Set
            m_StkNr = Value
            OnPropertyChanged("StkNr")
        End Set
    End Property

    Private m_NumberStr As String
    ''' <summary>
    ''' Nummer als String, initial der String-Wert von NumberInt.
    ''' Wird zum Eingeben einer Nummer verwendet.
    ''' </summary>
    Public Property NumberStr As String
        Get
            Return m_NumberStr
        End Get
        Set
            m_NumberStr = Value
            OnPropertyChanged("NumberStr")
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no number has been assigned yet.
    ''' </summary>
    Private m_NumberInt As Integer?
    ''' <summary>
    ''' Nummer als Integer.
    ''' Wird zum Durchgeben der Nummer an die View verwendet.
    ''' </summary>
    Public Property NumberInt As Integer?
        Get
            Return m_NumberInt
        End Get
        Set
            m_NumberInt = Value
            OnPropertyChanged("NumberInt")
        End Set
    End Property

    Public ReadOnly Property NumberIntEnd As Integer?
        Get
            ' Without a start number there is no end, whatever Count holds.
            If NumberInt IsNot Nothing Then
                ' A range of Count numbers ends Count - 1 after the start, e.g. NumberInt 5 with
                ' Count 3 gives 7; the sum can overflow near Integer.MaxValue.
                If Count IsNot Nothing AndAlso Count > 1 Then
                    Return NumberInt + (Count - 1)
                Else
                    ' Count of Nothing, zero, negative or 1 means a single number, so the end
                    ' equals the start.
                    Return NumberInt + 0
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsRange As Boolean
        Get
            ' A Count of Nothing makes the comparison Nothing, which If treats as False, so an
            ' element without Count is never a range.
            If Me.Count > 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private m_Count As Integer?
    ''' <summary>
    ''' Anzahl der Zahlen, mit dem das Element nummeriert werden soll (bei Vereinzeln)
    ''' </summary>
    Public Property Count As Integer?
        Get
            Return m_Count
        End Get
        Set
            Me.m_Count = Value
            OnPropertyChanged("Count")
        End Set
    End Property

    Private m_TSNR As String
    ''' <summary>
    ''' Container-Nummer des Elements
    ''' </summary>
    Public Property TSNR As String
        Get
            Return m_TSNR
        End Get
        Set(value As String)
            m_TSNR = value
        End Set
    End Property

    Private m_ConnectedToRV As String
    ''' <summary>
    ''' Name des mit RV verbundenen Elements
    ''' </summary>
    Public Property ConnectedToRV As String
        Get
            Return m_ConnectedToRV
        End Get
        Set(value As String)
            m_ConnectedToRV = value
            OnPropertyChanged("ConnectedToRV")
        End Set
    End Property
End Class
