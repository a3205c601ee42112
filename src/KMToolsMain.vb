' Provides a plug-in panel for the graph editor that counts and draws selected elements, manages
' report windows and offers batch edits on the current graph document. The constructor loads the
' security policy and help namespace, and the Load handler then builds the header, hooks project
' and container-form events, registers an external draw delegate and hosts the NumElements view,
' whose view model receives selection, drawing and document-change calls. Open report windows are
' kept in a dictionary keyed by their ID. Each selection change pushes the current selection keys
' into them, and their datasets are filtered by per-project read rights. Command buttons resize
' block icons from a fixed table, clear read-only flags, and copy a room value into groups that
' lie inside rooms.
Imports System.ComponentModel
Imports ISH.XMLStructure
Imports ISH.PlugInLib
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports LROOESecure

<PlugInInfo("NordeLix", False, "NordeLix")>
<SecurityInfo("NordeLix")>
Public Class KMToolsMain
    ''' <summary>
    ''' The policy is fetched here, before Load runs, because LoadHeader reads m_SecPolicy.AllowRead
    ''' to decide whether the reports button is shown.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        'Initilize Myplugin-Security checking
        m_SecPolicy = LROOESecurityProvider.GetInheritedSecPolicy(ProvidedName)
        hlp.InitializeHelpNamespaceFromType(GetType(KMToolsMain))
    End Sub

    Dim m_SelectedGraphNode As ISHGraphNode = Nothing
    Dim m_EventsEnabled As Boolean = True
    Dim m_datasource As ISHDataSource
    Private m_SecPolicy As LROOESecurityPolicy
    Private m_Header As ucHeader

    ' Cache für Drawings aus der DB ... 
    Private m_ImageCache As New Dictionary(Of String, System.Drawing.Image)
    ' Cache für Graphelemente
    Private m_SelectCache As New List(Of ISHGBase)
    Public Const ProvidedName As String = "NordeLix"

    Private m_NumElements As ucNumElements

    ''' <summary>
    ''' Holds every open report window under its own ID. Windows are added in Reports_Click and
    ''' removed by ReportFormClosing or CloseAllReportWindows.
    ''' </summary>
    Private m_ReportWindows As New Dictionary(Of Guid, ISH.BLL.LROOE.FReports)

    ''' <summary>
    ''' Order matters here. The header needs the policy from the constructor, and m_NumElements is
    ''' created only at the end. Until then, SelectedGraphElementsChanged, ExternalDraw and
    ''' XMLDocChanged would dereference Nothing. m_datasource is assigned only in CheckDataSource,
    ''' so the view model gets whatever that has set so far, which may be Nothing.
    ''' </summary>
    Public Sub KMToolsMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        InitializeControlState()
        AddHandler CType(Me, IPlugIn).ContainerForm.FormClosing, AddressOf ContainerFormClosing
        AddHandler XMLProject.ActiveProjectChanged, AddressOf ActiveProjectChanged
        LoadHeader()
        ApplyRights()
        RegisterExternalDelegate()
        m_NumElements = New ucNumElements()
        m_NumElements.DataContext = New NumElementsViewModel(m_datasource)
        ElementHost1.Child = m_NumElements
    End Sub

    Private Sub LoadHeader()
        m_Header = New ucHeader()
        panTop.Controls.Add(m_Header)
        m_Header.Title = "KM Plan Tools"
        m_Header.ShowReports = m_SecPolicy.AllowRead
        m_Header.ShowHelp = True
        AddHandler m_Header.HelpClicked, AddressOf cmdHelp_Click
        AddHandler m_Header.ReportClicked, AddressOf Reports_Click
        m_Header.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Does something only when the active project has a data source with the name in
    ''' My.Settings.DataSource. Otherwise the tab and panel states stay as they were. Afterwards it
    ''' replays the current graph selection so the view model and reports reflect the newly found
    ''' data source.
    ''' </summary>
    Private Sub CheckDataSource()
        If XMLProject.ActiveProject IsNot Nothing AndAlso XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource) IsNot Nothing Then
            tabMain.Enabled = True
            panNoDataSource.Visible = False
            m_datasource = XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource)
            If XMLDocument.XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
                SelectedGraphElementsChanged(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
            End If
        End If
    End Sub

    Private Sub ApplyRights()
    End Sub

    ''' <summary>
    ''' Layout is suspended while the two panels are added to panMain. The container form's minimum
    ''' size is the control's minimum plus 10 by 30, leaving room for the form's frame.
    ''' </summary>
    Private Sub InitializeControlState()
        Me.SuspendLayout()
        ContainerFormMenu.Visible = False
        ContainerForm.MinimumSize = New Size(Me.MinimumSize.Width + 10, Me.MinimumSize.Height + 30)
        ContainerForm.Icon = System.Drawing.Icon.FromHandle(My.Resources.PlugInIcon.GetHicon())
        tabMain.Visible = False
        panKUInv.Visible = True
        panNoDataSource.Visible = False
        panMain.Controls.Add(panKUInv)
        panMain.Controls.Add(panNoDataSource)
        Me.ResumeLayout(True)
        ' Runs after ResumeLayout so the control's final size is used, and stretches panMain from
        ' its own position to the control's right and bottom edges.
        panMain.Width = Me.Width - panMain.Left
        panMain.Height = Me.Height - panMain.Top
        panKUInv.Dock = DockStyle.Fill
    End Sub

    Private Sub ContainerFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        CloseAllReportWindows()
    End Sub

    Private Sub ActiveProjectChanged(ByVal sender As Object, ByVal e As ActiveProjectChangedEventArgs)
        CheckDataSource()
    End Sub

    ''' <summary>
    ''' Report windows are refreshed only when at least one is open, which skips the two key lookups
    ''' in UpdateReportWindows otherwise.
    ''' </summary>
    Public Overrides Sub SelectedGraphElementsChanged(ByVal Elements As ISH.ISHCollections.ISHHashArrayList)
        CType(m_NumElements.DataContext, NumElementsViewModel).SelectedGraphElementsChanged(Elements, XMLDocument.XMLDoc.CurrentXMLDoc)
        If m_ReportWindows.Count > 0 Then UpdateReportWindows()
    End Sub

    ''' <summary>
    ''' Called on load and again on each document change, so every new graph document gets the
    ''' delegate under ProvidedName. With no current document, nothing is registered. Any failure is
    ''' only logged.
    ''' </summary>
    Private Sub RegisterExternalDelegate()
        Try
            If XMLDocument.XMLDoc.CurrentXMLDoc?.GraphDoc IsNot Nothing Then
                Dim drawDelegate As New ISHGDocument.ExternalDrawObjects(AddressOf ExternalDraw)
                ' The value 99 is passed unchanged as the third argument of
                ' SetExternalDrawObjectsDelegate.
                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SetExternalDrawObjectsDelegate(ProvidedName, drawDelegate, 99)
            End If
        Catch ex As Exception
            ISH.LogHandler.LogError(GetType(KMToolsMain), "Fehler beim registrieren des ExternalDrawDelegates.", ex)
        End Try
    End Sub

    Private Sub ExternalDraw(ByVal sender As Object, ByVal e As ExternalDrawObjectsEventArgs)
        CType(m_NumElements.DataContext, NumElementsViewModel).ExternalDraw(e)
    End Sub

    ''' <summary>
    ''' Centres both panels in panMain. For example, an 800 by 600 panMain and a 200 by 100 panel
    ''' give a location of (300, 250).
    ''' </summary>
    Private Sub KMToolsMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        panNoDataSource.Location = New Point(CInt(panMain.Width / 2 - panNoDataSource.Width / 2), CInt(panMain.Height / 2 - panNoDataSource.Height / 2))
        lblNoRights.Location = New Point(CInt(panMain.Width / 2 - lblNoRights.Width / 2), CInt(panMain.Height / 2 - lblNoRights.Height / 2))
    End Sub

    Public Overrides Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument)
    End Sub

    Public Overrides Sub InitializeContainerForm()
    End Sub

    Public Overrides Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As XMLDocument.XMLDoc) As Boolean
    End Function

    Public Overrides Function ShutDownPlugIn() As Boolean
        RemoveHandler XMLProject.ActiveProjectChanged, AddressOf ActiveProjectChanged
        Return True
    End Function

    ''' <summary>
    ''' The caches are cleared before the delegate is re-registered and the view model is told, so
    ''' nothing cached from the previous document is reused.
    ''' </summary>
    Public Overrides Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDocument.XMLDoc)
        m_SelectCache.Clear()
        m_ImageCache.Clear()
        RegisterExternalDelegate()
        CType(m_NumElements.DataContext, NumElementsViewModel).XMLDocChanged(CurrXMLDoc)
    End Sub

    ''' <summary>
    ''' The form is added to the dictionary before UpdateReportWindows and Show. This way the new
    ''' window already carries the current selection keys when it appears.
    ''' </summary>
    Private Sub Reports_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As New ISH.BLL.LROOE.FReports()
        AddHandler frm.FormClosing, AddressOf ReportFormClosing
        AddHandler frm.UpdateReportDataSet, AddressOf UpdateReportDataset
        AddHandler frm.ArrangeWindows, AddressOf ArrangeReportWindows
        AddHandler frm.MinimizeWindows, AddressOf MinimizeWindows
        AddHandler frm.RestoreWindows, AddressOf RestoreWindows
        m_ReportWindows.Add(frm.ID, frm)
        UpdateReportWindows()
        frm.Show()
    End Sub

    ''' <summary>
    ''' A Tag of "IGNORE" marks windows being closed by CloseAllReportWindows. Skipping their
    ''' removal here keeps m_ReportWindows unchanged while that method is still enumerating it. That
    ''' method clears the dictionary itself afterwards.
    ''' </summary>
    Private Sub ReportFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        Try
            Dim frm As ISH.BLL.LROOE.FReports = CType(sender, ISH.BLL.LROOE.FReports)
            Dim id As Guid = frm.ID
            If m_ReportWindows.ContainsKey(id) AndAlso frm.Tag <> "IGNORE" Then
                m_ReportWindows.Remove(id)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tags each window before closing it so ReportFormClosing leaves the dictionary alone during
    ''' the loop. The dictionary is emptied only once all windows are closed and disposed.
    ''' </summary>
    Private Sub CloseAllReportWindows()
        Try
            For Each win As ISH.BLL.LROOE.FReports In m_ReportWindows.Values
                win.Tag = "IGNORE"
                win.Close()
                win.Dispose()
            Next
            m_ReportWindows.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds both key sets once and gives every open window the same values: the floor ids split
    ''' on commas into an array, and the selection keys for "NETTOFLAECHE" as a single string.
    ''' </summary>
    Private Sub UpdateReportWindows()
        ' Float Refs
        Dim floorids() As String = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn.Split(","c)
        Dim rkvIDs As String = ISH.BLL.Common.ObjectKeyProvider.GetRKVIds_FromCurrentSel_SQLIn("NETTOFLAECHE")

        For Each win As ISH.BLL.LROOE.FReports In m_ReportWindows.Values
            win.SelectedObjects = rkvIDs
            win.ObjectList = floorids
        Next
    End Sub

    ''' <summary>
    ''' Tiles all report windows side by side across the working area of the screen holding the
    ''' window that raised the event. For example, a 1920-pixel width with 3 windows gives 640-pixel
    ''' windows at x = 0, 640 and 1280, each with the full working height.
    ''' </summary>
    Private Sub ArrangeReportWindows(ByVal sender As Object, ByVal e As EventArgs)
        Dim scr As Screen = Screen.FromHandle(CType(sender, ISH.BLL.LROOE.FReports).Handle)
        Dim winWidth, idx As Integer
        winWidth = CInt(scr.WorkingArea.Width / m_ReportWindows.Count)
        idx = 0
        For Each frm As Form In m_ReportWindows.Values
            frm.WindowState = FormWindowState.Normal
            frm.Location = New Point(winWidth * idx, 0)
            frm.Size = New Size(winWidth, scr.WorkingArea.Height)
            idx += 1
        Next
    End Sub

    Private Sub MinimizeWindows(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In m_ReportWindows.Values
            frm.WindowState = FormWindowState.Minimized
        Next
    End Sub

    Private Sub RestoreWindows(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In m_ReportWindows.Values
            frm.WindowState = FormWindowState.Normal
        Next
    End Sub

    ''' <summary>
    ''' Only the five named reports are handled. Other report names leave e.UpdatedData untouched.
    ''' The filtering works on a copy, so e.Data itself is not changed.
    ''' </summary>
    Private Sub UpdateReportDataset(ByVal sender As Object, ByVal e As ISH.BLL.LROOE.UpdateReportDataSetEventArgs)
        Dim delRows As ArrayList
        Dim row As DataRow
        Try
            If e.ReportName = "Buchliste(Alle)" OrElse e.ReportName = "Ausgeborgte Bücher" OrElse e.ReportName = "Buchliste(Auswahl)" OrElse e.ReportName = "Rückgabe überfällig" OrElse e.ReportName = "Wieoft wurden die Bücher ausgeborgt" Then
                e.UpdatedData = e.Data.Copy()
                ' Rows are filtered only for group levels above 100. Lower levels receive the full
                ' copy.
                If m_SecPolicy.GroupLevel > 100 Then
                    delRows = New ArrayList()
                    For Each row In e.UpdatedData.Rows
                        Try
                            ' The first six characters of rkv_id are the project key for the
                            ' per-project policy. A shorter id, or a failing policy lookup, throws
                            ' and the row is removed, since its read right can't be confirmed.
                            If Not IsDBNull(row("rkv_id")) AndAlso row("rkv_id") <> String.Empty AndAlso Not LROOESecurityProvider.GetInheritedSecPolicyProjectDependend(ProvidedName, row("rkv_id").ToString().Substring(0, 6)).AllowRead Then
                                delRows.Add(row)
                            End If
                        Catch ex As Exception
                            delRows.Add(row)
                        End Try
                    Next
                    ' Rows are collected first and removed afterwards, because removing from Rows
                    ' while enumerating it would break the For Each above. AcceptChanges then
                    ' commits the removals in the copy.
                    For Each delRow As DataRow In delRows
                        e.UpdatedData.Rows.Remove(delRow)
                    Next
                    e.UpdatedData.AcceptChanges()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Help.ShowHelp(Me, hlp.HelpNamespace)
    End Sub

    ''' <summary>
    ''' Table columns are block name, width, height and offset x/y, written with comma decimals and
    ''' parsed by CDbl under the current culture. Only graph objects whose BlockName matches a row
    ''' are cast to ISHGIcon and changed.
    ''' </summary>
    Private Sub cmdBlockSize_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBlockSize.Click
        Dim tbl As New DataTable()
        tbl.Columns.Add("name")
        tbl.Columns.Add("w")
        tbl.Columns.Add("h")
        tbl.Columns.Add("x")
        tbl.Columns.Add("y")
        tbl.Rows.Add("BL_DL250", "25,0000", "25,0000", "-12,5000", "12,5000")
        tbl.Rows.Add("BL_LE1x14", "62,0000", "12,0000", "-31,0000", "6,0000")
        tbl.Rows.Add("BL_LE1x54", "124,8000", "11,4000", "-62,4000", "5,7000")
        tbl.Rows.Add("BL_RL_D_rechts", "37,2000", "12,0000", "-18,6000", "6,0000")
        tbl.Rows.Add("BL_RL_D_unten", "37,2000", "12,0000", "-18,6000", "6,0000")
        tbl.Rows.Add("ER_Bad", "18,1904", "18,1904", "-9,0952", "9,0952")
        tbl.Rows.Add("ER_PotSchiene", "30,0000", "14,5000", "-15,0000", "1,2500")
        tbl.Rows.Add("leu_meßpunkt", "10,3680", "10,3680", "-5,1840", "5,1840")
        tbl.Rows.Add("NT_Da2", "13,9956", "14,5000", "-6,7500", "0,0000")
        tbl.Rows.Add("NT_Daemerungs-Fuehler", "22,1250", "22,1250", "-11,0625", "11,0625")
        tbl.Rows.Add("SA_AusS 1-p", "21,3014", "29,3026", "-6,7500", "22,5526")
        tbl.Rows.Add("SA_BewegungsM", "16,9706", "20,0000", "-8,4853", "0,0000")
        tbl.Rows.Add("SA_NotAusS", "19,0000", "19,0000", "-9,5000", "9,5000")
        tbl.Rows.Add("SA_WechselS", "29,1028", "45,1052", "-14,5514", "22,5526")
        tbl.Rows.Add("ST_Ausl230 1p", "15,5000", "22,8205", "-5,5000", "17,3205")
        tbl.Rows.Add("ST_Ausl230 1-p", "18,1940", "18,1940", "-9,0952", "9,0952")
        tbl.Rows.Add("ST_CEEKSteckd", "10,9999", "14,5000", "-5,5000", "0,0000")
        tbl.Rows.Add("ST_Heizkoerper", "32,8284", "12,8284", "-16,4142", "6,4142")
        tbl.Rows.Add("ST_Schuko1-fach", "10,9999", "14,5000", "-5,5000", "0,0000")
        tbl.Rows.Add("ST_Schuko3-fach", "33,0153", "14,5000", "16,4999", "0,0000")
        tbl.Rows.Add("SV-1250kVA", "416,7734", "176,2980", "-6,0937", "88,1286")
        tbl.Rows.Add("USV-150kVA", "1187,4731", "330,0000", "-1187,4731", "165,0000")
        tbl.Rows.Add("Verteiler100x100", "100,0000", "100,0000", "0,0000", "100,0000")
        tbl.Rows.Add("ZU_MagnKartL", "16,4664", "13,6052", "-8,2332", "0,0000")
        tbl.Rows.Add("ZU_MotSichRig", "24,0000", "20,0000", "-14,0000", "0,0000")
        tbl.Rows.Add("ZU_Reedk", "9,0000", "9,0000", "-4,5000", "4,5000")
        For Each obj As ISHGBase In XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
            ' Single quotes in the block name are doubled so the name stays a valid string literal
            ' in the DataTable.Select filter.
            Dim rows() As DataRow = tbl.Select("name='" & Replace(obj.BlockName, "'", "''") & "'")
            If rows IsNot Nothing AndAlso rows.Length > 0 Then
                Dim icon As ISHGIcon = CType(obj, ISHGIcon)
                ' Values are divided by 100 and y is negated. For BL_DL250, this gives width and
                ' height 0.25, OffsetX -0.125 and OffsetY -0.125.
                icon.Width = CDbl(rows(0)("w")) / 100
                icon.Height = CDbl(rows(0)("h")) / 100
                icon.OffsetX = CDbl(rows(0)("x")) / 100
                icon.OffsetY = -CDbl(rows(0)("y")) / 100
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears IsReadonly on every graph object of the current document. Any exception stops the
    ''' loop, shows the message and skips the "Fertig!" box.
    ''' </summary>
    Private Sub cmdUnsetReadOnly_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUnsetReadOnly.Click
        Try
            For Each obj As ISHGBase In XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
                obj.IsReadonly = False
            Next
            MsgBox("Fertig!", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(KMToolsMain), "Fehler beim Aufheben des Schreibschutzes." & vbCrLf & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only while the markup plug-in reports an active markup. The target attribute names come
    ''' from txtUpdateRNRAttributes, lower-cased and split on semicolons. For example, "RNR;Bez"
    ''' becomes "rnr" and "bez".
    ''' </summary>
    Private Sub cmdUpdateRNR_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdateRNR.Click
        Dim doc As ISHGDocument
        Dim attribs() As String
        Dim groups, rooms As IEnumerable(Of ISHGBase)
        Try
            If CBool(PlugInManager.QueryInformation("IsMarkupActive", "Markup", ProvidedName)) Then
                doc = XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc
                attribs = txtUpdateRNRAttributes.Text.ToLower().Split(";"c)
                groups = From base As ISHGBase In doc.GraphObjects Select base Where TypeOf base Is ISHGGroupInstance
                ' The room query is deferred, so it is evaluated again for every group, and both
                ' Count and ElementAtOrDefault run it again.
                rooms = From base As ISHGBase In doc.GraphObjects Select base Where base.GewerkID = 49
                For Each grp As ISHGBase In groups
                    ' The group's anchor point is transformed by the document, and the first room
                    ' containing that point supplies the values. Groups outside every room are
                    ' skipped.
                    Dim pt As ISH.ISHGeometrics.ISHPoint = ISH.ISHGeometrics.ISHPoint.FromPointF(doc.TransformPoint(grp))
                    Dim found As IEnumerable(Of ISHGBase) = From room In rooms Select room Where room.PointInObject(pt)
                    If found.Count() > 0 Then
                        Dim destValues As ISHTypeDescriptor = CType(grp.AttachedObjects, ISHGraphNode).ThemeFieldValues
                        Dim srcValues As ISH.ISHCollections.ISHStringDictonary = CType(found.ElementAtOrDefault(0).AttachedObjects, ISHGraphNode).ThemeFieldValColl
                        For Each attrib As String In attribs
                            If destValues.Values.ContainsKey(attrib) Then
                                Dim oldValue As String = CStr(destValues.Values(attrib))
                                ' Every listed attribute receives the same source value, read
                                ' under the single key typed in txtUpdateRNRAttributesSrc.
                                Dim newValue As String = srcValues(txtUpdateRNRAttributesSrc.Text)
                                If newValue <> oldValue Then
                                    ' The write goes through the property descriptor under the
                                    ' upper-cased name, even though the lookup used the
                                    ' lower-cased key, and it happens only when the value actually
                                    ' differs.
                                    destValues.GetProperty(attrib.ToUpper()).SetValue(destValues, newValue)
                                End If
                            End If
                        Next
                    End If
                Next
                MsgBox("Die Raumdaten wurden erfolgreich aktualisiert.", MsgBoxStyle.Information)
            Else
                MsgBox("Die Änderungen können leider nicht durchgeführt werden, da kein Markup aktiv ist.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(KMToolsMain), "Fehler beim aktualisierren der Raumnummern." & vbCrLf & ex.Message, ex)
        End Try
    End Sub
End Class
