' Stand-in for the host program, which can't be had here: it opens a plain-text document, runs the
' add-in's command on it as the host does when a user picks the command, then prints the result and
' what each element holds.
Module Host

    Sub Main(ByVal args As String())
        Dim doc As New Document
        For Each line As String In IO.File.ReadAllLines(args(0))
            Dim words As String() = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue For
            If words(0) = "binding" Then
                ' Revit's Definition is abstract with a read-only Name, so building one by name
                ' like this works only with these stub classes.
                doc.ParameterBindings.Insert(New Definition With {.Name = words(1)}, New ElementBinding)
                Continue For
            End If

            Dim elem As Element
            Select Case words(0)
                Case "Room" : elem = New Room
                Case "FamilyBase" : elem = New FamilyBase
                Case "Symbol" : elem = New Symbol
                Case Else : elem = New Element
            End Select
            elem.Id = New ElementId(CInt(words(1)))
            For Each word As String In words.Skip(2)
                If word = "category" Then
                    elem.Category = New Category
                ElseIf word = "geometry" Then
                    elem.GeometryElement = New Geometry.Element
                Else
                    Dim name As String = word.Replace("readonly:", "")
                    elem.ParameterList.Add(New Parameter With {.Definition = New Definition With {.Name = name}, _
                                                               .IsReadOnly = name <> word})
                End If
            Next
            doc.ElementList.Add(elem)
        Next

        Dim commandData As New ExternalCommandData With {.Application = New Application With {.ActiveDocument = doc}}
        Dim command As IExternalCommand = New UpdateRevitExternalIDName.UpdateRevitExternalIDName
        Dim message As String = ""
        Console.WriteLine(command.Execute(commandData, message, New ElementSet).ToString())
        If message <> "" Then Console.WriteLine(message)
        For Each elem As Element In doc.ElementList
            Console.Write(TypeName(elem) & " " & elem.Id.Value)
            For Each param As Parameter In elem.ParameterList
                Console.Write(" " & param.Definition.Name & "=" & param.Value)
            Next
            Console.WriteLine()
        Next
    End Sub

End Module
