' Runs as a Revit external command that copies each element's own Id value into a parameter named
' RevitExternalIDName. Execute first scans the active document's parameter bindings for that name.
' If the name is not bound, it stops with a Failed result and a message. Otherwise it passes rooms
' from rvtUtility.FilterByType, then model elements from rvtUtility.GetAllModelElements, to
' rvtUtility.writeElemIDtoParam. It adds up that helper's 1 or 0 results and shows the totals in a
' closing message box.
Imports Autodesk.Revit
Imports Autodesk.Revit.Parameters
Imports Autodesk.Revit.Collections
Imports Autodesk.Revit.Geometry

Public Class UpdateRevitExternalIDName
    Implements Autodesk.Revit.IExternalCommand

    Function Execute(ByVal commandData As Autodesk.Revit.ExternalCommandData, _
                     ByRef message As String, _
                     ByVal elements As Autodesk.Revit.ElementSet) _
                     As Autodesk.Revit.IExternalCommand.Result _
                        Implements Autodesk.Revit.IExternalCommand.Execute
        Dim revApp As Autodesk.Revit.Application = commandData.Application
        ' Stays False unless the binding scan finds the name, so an exception during that scan
        ' also leads to the Failed return below.
        Dim hasShareParam As Boolean = False


        Try
            'Need to check for shared parameter with existing projet shared parameter 
            Dim projBindings As BindingMap = revApp.ActiveDocument.ParameterBindings
            Dim projIterator As DefinitionBindingMapIterator = projBindings.ForwardIterator
            While projIterator.MoveNext
                Dim elemBinding As ElementBinding = projIterator.Current
                Dim elemDefinition As Definition = projIterator.Key
                Debug.Print(elemDefinition.Name)
                ' Matching is by the definition's exact name, and the first match ends the scan.
                If elemDefinition.Name = "RevitExternalIDName" Then
                    hasShareParam = True
                    Exit While
                End If
            End While
        Catch ex As Exception
            'do nothing
        End Try

        If Not hasShareParam Then
            message = "Shared Parameter ""RevitExternalIDName"" must be defined before proceeding"

            Return Autodesk.Revit.IExternalCommand.Result.Failed
        End If


        Try



            Dim iCountSuceeded As Integer = 0
            Dim iCountFailed As Integer = 0

            Dim elemFiltered As List(Of Autodesk.Revit.Element) = _
                    rvtUtility.FilterByType(revApp, GetType(Autodesk.Revit.Elements.Room))
            For Each room As Autodesk.Revit.Element In elemFiltered
                ' writeElemIDtoParam also returns 1 for an element that has no such parameter, so
                ' the succeeded count includes elements that were skipped.
                If rvtUtility.writeElemIDtoParam(room, "RevitExternalIDName") = 1 Then
                    iCountSuceeded += 1
                Else
                    iCountFailed += 1
                End If
            Next

            'get all elements
            Dim elemList As ElementSet = rvtUtility.GetAllModelElements(revApp)
            ' A room that also passes GetAllModelElements' filter is written and counted a second
            ' time.
            For Each elem As Autodesk.Revit.Element In elemList
                If rvtUtility.writeElemIDtoParam(elem, "RevitExternalIDName") = 1 Then
                    iCountSuceeded += 1
                Else
                    iCountFailed += 1
                End If
            Next

            MsgBox("Finished" & vbCrLf & iCountSuceeded & " Elements processed..." & vbCrLf & iCountFailed & " Elements not processed...", _
                   MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Title:="Transfer Revit ID to RevitExternalIDName Parameter")
            Return Autodesk.Revit.IExternalCommand.Result.Succeeded
        Catch ex As Exception
            message = "Application has failed. " & vbCrLf & ex.Message
            Return Autodesk.Revit.IExternalCommand.Result.Failed
        End Try

    End Function

End Class
