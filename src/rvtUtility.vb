' Shared helpers that collect elements from the active Revit document and write an element's Id
' into a named parameter. GetAllClasstype and GetAllModelElements walk every document element with
' the document iterator, while FilterByType hands the selection to a Revit type filter.
' writeElemIDtoParam reports each write as 1 or 0 so that callers can add up results.
Imports Autodesk.Revit

Public Class rvtUtility

    Public Shared Function GetAllClasstype(ByVal revitApp As Autodesk.Revit.Application, _
                            ByVal elemType As String) As Autodesk.Revit.ElementSet

        Dim elementSet As Autodesk.Revit.ElementSet = revitApp.Create.NewElementSet

        Dim elemIterator As IEnumerator = revitApp.ActiveDocument.Elements
        While elemIterator.MoveNext
            Dim elem As Autodesk.Revit.Element = elemIterator.Current

            ' TypeName gives the bare class name without a namespace, so elemType must be passed
            ' in that form, for example "Room" rather than a qualified name.
            If TypeName(elem) = elemType Then
                elementSet.Insert(elem)
            End If

        End While

        Return elementSet
    End Function


    Public Shared Function FilterByType(ByVal rvtApp As Autodesk.Revit.Application, _
                                        ByVal rvtTypeFilter As System.Type) _
                            As List(Of Autodesk.Revit.Element)

        ' The filtered Elements call below fills this list in place, and the same list is
        ' returned, empty if nothing matches.
        Dim elementList As New List(Of Autodesk.Revit.Element)

        'Filter the elements of one type
        Dim typeFilter As Autodesk.Revit.Filter = rvtApp.Create.Filter.NewTypeFilter(rvtTypeFilter)

        'Applies filter and returns the elements to elementList
        rvtApp.ActiveDocument.Elements(typeFilter, elementList)

        Return elementList
    End Function

    Public Shared Function writeElemIDtoParam(ByVal elem As Autodesk.Revit.Element, _
                                              ByVal paramName As String) As Integer

        Dim projParameter As Autodesk.Revit.Parameter = elem.Parameter(paramName)


        ' A missing parameter returns 1, the same as a successful write, so callers cannot tell
        ' the two apart; Set returning False or throwing gives 0.
        If projParameter IsNot Nothing Then
            Try
                If projParameter.Set(elem.Id.Value) Then
                    Return 1
                Else
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        Else
            Return 1
        End If

    End Function

    Public Shared Function GetAllModelElements(ByVal app As Autodesk.Revit.Application) As ElementSet
        'From help files
        'Returns a list of all model elements that are not types,
        'families, symbols, or 2D elements.

        Dim elements As Autodesk.Revit.ElementSet = app.Create.NewElementSet()
        Dim elemIterator As Autodesk.Revit.ElementIterator
        Dim opt As Autodesk.Revit.Geometry.Options = app.Create.NewGeometryOptions()
        ' Fine detail is used here only to test whether any geometry exists; elements with no
        ' Category, or whose Geometry returns Nothing, are left out.
        opt.DetailLevel = Geometry.Options.DetailLevels.Fine
        elemIterator = app.ActiveDocument.Elements
        While elemIterator.MoveNext
            Dim elem As Autodesk.Revit.Element = elemIterator.Current
            If TypeOf elem IsNot Autodesk.Revit.Symbol AndAlso _
                TypeOf elem IsNot Autodesk.Revit.Elements.FamilyBase Then
                'Eliminate everything uninteresting
                If elem.Category IsNot Nothing Then
                    Dim geom As Autodesk.Revit.Geometry.Element = elem.Geometry(opt)

                    If geom IsNot Nothing Then
                        elements.Insert(elem)
                    End If
                End If
            End If
        End While

        Return elements
    End Function


End Class
