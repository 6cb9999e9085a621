' Stand-in for the host program's API (Autodesk.Revit), which can't be had here: only the members
' that the add-in calls, plus the plain fields that the stand-in host and the tests fill a document
' with and read a parameter back from.

Namespace Autodesk.Revit

    Public Interface IExternalCommand
        Enum Result
            Succeeded
            Failed
            Cancelled
        End Enum

        Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, _
                         ByVal elements As ElementSet) As Result
    End Interface

    Public Class ExternalCommandData
        Public Application As Application
    End Class

    Public Class Application
        Public ActiveDocument As Document
        Public ReadOnly Create As New Creator
    End Class

    Public Class Creator
        Public ReadOnly Filter As New FilterCreator

        Public Function NewElementSet() As ElementSet
            Return New ElementSet
        End Function

        Public Function NewGeometryOptions() As Geometry.Options
            Return New Geometry.Options
        End Function
    End Class

    Public Class FilterCreator
        Public Function NewTypeFilter(ByVal type As System.Type) As Filter
            Return New Filter With {.Type = type}
        End Function
    End Class

    Public Class Filter
        Public Type As System.Type
    End Class

    Public Class Document
        Public ReadOnly ParameterBindings As New Parameters.BindingMap
        ' Every element of the document, in the order it was added.
        Public ReadOnly ElementList As New List(Of Element)

        Public Function Elements() As ElementIterator
            Return New ElementIterator(ElementList.GetEnumerator())
        End Function

        ' Adds each element of the filter's type, or of a subclass of it, to list.
        Public Function Elements(ByVal filter As Filter, ByVal list As List(Of Element)) As Integer
            Dim matches As List(Of Element) = ElementList.FindAll(Function(elem) filter.Type.IsInstanceOfType(elem))
            list.AddRange(matches)
            Return matches.Count
        End Function
    End Class

    Public Class ElementIterator
        Implements IEnumerator

        Private ReadOnly items As IEnumerator

        Public Sub New(ByVal items As IEnumerator)
            Me.items = items
        End Sub

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return items.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return items.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            items.Reset()
        End Sub
    End Class

    Public Class ElementSet
        Implements IEnumerable

        Private ReadOnly items As New List(Of Element)

        Public Sub Insert(ByVal element As Element)
            ' A List keeps duplicates and Insert returns nothing in this stub, unlike Revit's
            ' ElementSet, whose Insert returns False for an element it already holds.
            items.Add(element)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class ElementId
        Public ReadOnly Value As Integer

        Public Sub New(ByVal value As Integer)
            Me.Value = value
        End Sub
    End Class

    Public Class Category
    End Class

    Public Class Element
        Public Id As ElementId
        Public Category As Category
        ' What Geometry gives; Nothing where the element yields no geometry.
        Public GeometryElement As Autodesk.Revit.Geometry.Element
        Public ReadOnly ParameterList As New List(Of Parameter)

        Public Function Parameter(ByVal name As String) As Parameter
            Return ParameterList.Find(Function(param) param.Definition.Name = name)
        End Function

        Public Function Geometry(ByVal options As Autodesk.Revit.Geometry.Options) As Autodesk.Revit.Geometry.Element
            ' options is ignored in this stub, so DetailLevel changes nothing, unlike Revit, which
            ' builds the returned geometry at the requested detail level.
            Return GeometryElement
        End Function
    End Class

    Public Class Symbol
        Inherits Element
    End Class

    Public Class Parameter
        Public Definition As Parameters.Definition
        Public IsReadOnly As Boolean
        Public Value As Integer

        ' Stores value and returns True; a read-only parameter keeps its value and returns False.
        Public Function [Set](ByVal value As Integer) As Boolean
            If IsReadOnly Then Return False
            Me.Value = value
            Return True
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.Elements

    Public Class Room
        Inherits Element
    End Class

    Public Class FamilyBase
        Inherits Element
    End Class

End Namespace

Namespace Autodesk.Revit.Geometry

    Public Class Options
        Public Enum DetailLevels
            Coarse
            Medium
            Fine
        End Enum

        Public DetailLevel As DetailLevels
    End Class

    Public Class Element
    End Class

End Namespace

Namespace Autodesk.Revit.Parameters

    Public Class Definition
        Public Name As String
    End Class

    Public Class ElementBinding
    End Class

    Public Class BindingMap
        Private ReadOnly bindings As New Dictionary(Of Definition, ElementBinding)

        Public Sub Insert(ByVal key As Definition, ByVal item As ElementBinding)
            ' Insert returns nothing here and, through Dictionary.Add, throws when the same
            ' Definition object is inserted twice, unlike Revit's BindingMap.Insert, which returns
            ' a Boolean for success.
            bindings.Add(key, item)
        End Sub

        Public Function ForwardIterator() As DefinitionBindingMapIterator
            Return New DefinitionBindingMapIterator(bindings.GetEnumerator())
        End Function
    End Class

    Public Class DefinitionBindingMapIterator
        Private ReadOnly pairs As IEnumerator(Of KeyValuePair(Of Definition, ElementBinding))

        Public Sub New(ByVal pairs As IEnumerator(Of KeyValuePair(Of Definition, ElementBinding)))
            Me.pairs = pairs
        End Sub

        Public Function MoveNext() As Boolean
            Return pairs.MoveNext()
        End Function

        Public ReadOnly Property Key As Definition
            Get
                Return pairs.Current.Key
            End Get
        End Property

        Public ReadOnly Property Current As ElementBinding
            Get
                Return pairs.Current.Value
            End Get
        End Property
    End Class

End Namespace
