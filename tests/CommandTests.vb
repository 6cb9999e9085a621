Public Class CommandTests

    Private Const ParamName As String = "RevitExternalIDName"

    ' Two rooms among a model element, a symbol, a family, an element with no category and one with
    ' no geometry.
    Private ReadOnly mixed As New Document
    ''' <summary>
    ''' Field initializers run in order before the constructor body, so mixed exists when Add is
    ''' first called and ElementList ends up holding Ids 31 to 37 in that order.
    ''' </summary>
    Private ReadOnly rooms As Element() = {Add(Of Room)(mixed, 31), Add(Of Room)(mixed, 32)}
    Private ReadOnly model As Element = Add(Of Element)(mixed, 33)

    Public Sub New()
        Add(Of Symbol)(mixed, 34)
        Add(Of FamilyBase)(mixed, 35)
        Add(Of Element)(mixed, 36, categorized:=False)
        Add(Of Element)(mixed, 37, hasGeometry:=False)
    End Sub

    ' Adds an element of type T to doc, by default with a category, geometry and ParamName.
    Private Shared Function Add(Of T As {Element, New})(ByVal doc As Document, ByVal id As Integer, _
            Optional ByVal categorized As Boolean = True, Optional ByVal hasGeometry As Boolean = True, _
            Optional ByVal isReadOnly As Boolean = False) As T
        ' The New constraint lets Add build any Element subclass; the parameter's Value starts at
        ' the Integer default 0, which the tests read as nothing written.
        Dim elem As New T With {.Id = New ElementId(id)}
        If categorized Then elem.Category = New Category
        If hasGeometry Then elem.GeometryElement = New Geometry.Element
        elem.ParameterList.Add(New Parameter With {.Definition = New Definition With {.Name = ParamName}, .IsReadOnly = isReadOnly})
        doc.ElementList.Add(elem)
        Return elem
    End Function

    Private Shared Function AppOf(ByVal doc As Document) As Application
        Return New Application With {.ActiveDocument = doc}
    End Function

    ' Runs the command as the host does, closing the box it shows; gives back the box's title.
    Private Shared Function Run(ByVal doc As Document, ByRef message As String, ByRef result As IExternalCommand.Result) As String
        ' Polls every 100 ms up to 50 times, about five seconds, for an open form; Invoke closes
        ' the first one found on the thread that owns it, and the poller gives back its title, or
        ' Nothing if no form appeared.
        Dim box = Threading.Tasks.Task.Run(Function()
                                               For i As Integer = 1 To 50
                                                   Threading.Thread.Sleep(100)
                                                   For Each form As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                                       Dim title As String = form.Text
                                                       form.Invoke(New Action(AddressOf form.Close))
                                                       Return title
                                                   Next
                                               Next
                                               Return Nothing
                                           End Function)
        Dim command As IExternalCommand = New UpdateRevitExternalIDName
        result = command.Execute(New ExternalCommandData With {.Application = AppOf(doc)}, message, New ElementSet)
        ' Result blocks until the poller ends, so a run that shows no box waits the full five
        ' seconds before Nothing comes back.
        Return box.Result
    End Function

    <Fact>
    Public Sub WritesEachRoomAndModelElementItsIdAndShowsTheSummary()
        Dim doc As New Document
        doc.ParameterBindings.Insert(New Definition With {.Name = ParamName}, New ElementBinding)
        Dim room As Room = Add(Of Room)(doc, 11, hasGeometry:=False)
        Dim model As Element = Add(Of Element)(doc, 12)
        Add(Of Element)(doc, 13, isReadOnly:=True)
        Dim result As IExternalCommand.Result

        ' Room 11 has no geometry yet is still expected to get its Id; element 13's read-only
        ' parameter is not asserted.
        Assert.Equal("Transfer Revit ID to RevitExternalIDName Parameter", Run(doc, Nothing, result))
        Assert.Equal(IExternalCommand.Result.Succeeded, result)
        Assert.Equal(11, room.Parameter(ParamName).Value)
        Assert.Equal(12, model.Parameter(ParamName).Value)
    End Sub

    <Fact>
    Public Sub FailsWithoutTheBindingAndWritesNothing()
        ' Only an "OtherName" binding exists, so the command is expected to fail, show no box and
        ' leave room 31's value at 0.
        mixed.ParameterBindings.Insert(New Definition With {.Name = "OtherName"}, New ElementBinding)
        Dim message As String = "", result As IExternalCommand.Result

        Assert.Null(Run(mixed, message, result))
        Assert.Equal(IExternalCommand.Result.Failed, result)
        Assert.Equal("Shared Parameter ""RevitExternalIDName"" must be defined before proceeding", message)
        Assert.Equal(0, rooms(0).Parameter(ParamName).Value)
    End Sub

    <Fact>
    Public Sub GetAllClasstypeGivesTheRoomsAlone()
        ' The type is named by a string here; Cast turns the result into Elements so it can be
        ' compared with rooms 31 and 32 in document order.
        Assert.Equal(rooms, rvtUtility.GetAllClasstype(AppOf(mixed), "Room").Cast(Of Element)())
    End Sub

    <Fact>
    Public Sub FilterByTypeGivesTheRoomsAlone()
        Assert.Equal(rooms, rvtUtility.FilterByType(AppOf(mixed), GetType(Room)))
    End Sub

    <Fact>
    Public Sub GetAllModelElementsLeavesOutSymbolsFamiliesAndWhatHasNoCategoryOrGeometry()
        ' Expected are 31, 32 and 33; Symbol 34, FamilyBase 35, 36 without a category and 37
        ' without geometry are left out.
        Assert.Equal({rooms(0), rooms(1), model}, rvtUtility.GetAllModelElements(AppOf(mixed)).Cast(Of Element)())
    End Sub

    <Fact>
    Public Sub WriteElemIDtoParamReportsWhatItWrote()
        ' A name the element lacks is expected to give 1 as well, while the read-only parameter on
        ' the new element 38 gives 0.
        Assert.Equal(1, rvtUtility.writeElemIDtoParam(model, ParamName))
        Assert.Equal(33, model.Parameter(ParamName).Value)
        Assert.Equal(1, rvtUtility.writeElemIDtoParam(model, "OtherName"))
        Assert.Equal(0, rvtUtility.writeElemIDtoParam(Add(Of Element)(mixed, 38, isReadOnly:=True), ParamName))
    End Sub

End Class
