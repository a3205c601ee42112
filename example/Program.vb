Imports ISH.PlugInLib
Imports ISH.Utilites
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine.ISHGraphObjects

''' <summary>
''' Plays the host's part: opens a plan, starts KMToolsService on it and prints every publication.
''' Usage: example PLAN [ELEMENT X Y] moves ELEMENT to (X, Y) through the document's Move command;
''' example --panel PLAN shows the panel KMToolsMain on the plan.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 0 on success, 1 when showing the panel throws, and 2 for a wrong argument count.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' "--panel" is tested before the count check, so "--panel PLAN" is handled here even
        ' though the check below would reject two arguments.
        If args.Length = 2 AndAlso args(0) = "--panel" Then
            Try
                ShowPanel(args(1))
                Return 0
            Catch ex As Exception
                Console.Error.WriteLine("The panel can't be shown: " & ex.ToString())
                Return 1
            End Try
        End If
        ' Only one argument (the plan) or four (plan, element name, X, Y) pass; three arguments,
        ' for example, print the usage and return 2.
        If args.Length <> 1 AndAlso args.Length <> 4 Then
            Console.Error.WriteLine("usage: example PLAN [ELEMENT X Y] | example --panel PLAN")
            Return 2
        End If
        XMLProject.ActiveProject = New XMLProject("KMTools")
        PropertyService.Set(Of String)("RKVView.Costumer", "TORLATIA")
        ' The opened plan becomes the current document, which the move and the lookups below read
        ' through XMLDoc.CurrentXMLDoc.
        XMLDoc.CurrentXMLDoc = XMLDoc.Open(args(0))

        Dim service As New KMToolsService()
        Console.WriteLine("== plan opened: " & args(0))
        ' Hands the plan to the service as a document change; whatever it publishes then collects
        ' in PlugInManager.Instance.Publications, which is printed next.
        service.XMLDocChanged(XMLDoc.CurrentXMLDoc)
        ' PrintPublications empties the list after printing, so the second call after the move
        ' shows only what the move produced.
        PrintPublications()

        If args.Length = 4 Then
            ' First throws InvalidOperationException when no element has exactly this name, and
            ' Cast throws if an object in the list is not an ISHGBase.
            Dim elem = XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects.Cast(Of ISHGBase)().First(Function(e) e.Name = args(1))
            ' Invariant culture makes "1.5" read as one and a half whatever the machine's locale.
            Dim x = Double.Parse(args(2), Globalization.CultureInfo.InvariantCulture)
            Dim y = Double.Parse(args(3), Globalization.CultureInfo.InvariantCulture)
            Console.WriteLine("== moved {0} to ({1}, {2})", elem.Name, args(2), args(3))
            ' Move takes offsets, not a target, so the difference from the current position is
            ' passed; for example, an element at (2, 3) moved to (5, 1) gives dx 3 and dy -2.
            XMLDoc.CurrentXMLDoc.GraphDoc.Move(New ArrayList From {elem}, x - elem.X, y - elem.Y)
            PrintPublications()
            ' CType throws InvalidCastException if AttachedObjects is not an ISHGraphNode.
            Console.WriteLine("{0}: ZU_RAUM_ID = {1}", elem.Name, CType(elem.AttachedObjects, ISHGraphNode).ThemeFieldValues("ZU_RAUM_ID"))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Shows KMToolsMain in a container form, as the host does.
    ''' </summary>
    Private Sub ShowPanel(plan As String)
        ' The menu strip is added to the form and made its MainMenuStrip before the panel receives
        ' it as ContainerFormMenu.
        Dim form As New Form With {.Text = "KM Plan Tools", .Size = New Size(1060, 700)}
        Dim menu As New MenuStrip()
        form.Controls.Add(menu)
        form.MainMenuStrip = menu
        Dim panel As New KMToolsMain With {.ContainerForm = form, .ContainerFormMenu = menu, .PlugInManager = PlugInManager.Instance, .Dock = DockStyle.Fill}
        form.Controls.Add(panel)
        XMLDoc.CurrentXMLDoc = XMLDoc.Open(plan)
        form.Show()
        XMLProject.ActiveProject = New XMLProject("KMTools")
        ' The document and then its current selection are pushed to the panel, in that order,
        ' before the message loop starts.
        panel.XMLDocChanged(XMLDoc.CurrentXMLDoc)
        panel.SelectedGraphElementsChanged(XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
        ' Blocks until the form is closed, so ShowPanel, and Main with 0, return only then.
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' Prints each publication as receiver and key, with its property values indented below, then
    ''' clears the list so no publication is printed twice.
    ''' </summary>
    Private Sub PrintPublications()
        For Each pub In PlugInManager.Instance.Publications
            Console.WriteLine("{0} {1}", pub.Receiver, pub.Key)
            ' A publication without values gets only its key line.
            If pub.Data IsNot Nothing Then
                For Each prop In pub.Data.Values
                    Console.WriteLine("    {0} = {1}", prop.Name, prop.Value)
                Next
            End If
        Next
        PlugInManager.Instance.Publications.Clear()
    End Sub
End Module
