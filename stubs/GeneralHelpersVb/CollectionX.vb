' Stand-in for GeneralHelpersVb's collection extensions (CollectionX), as HHHB3's models call them.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Namespace Global.System.Collections.Generic

    Public Module CollectionX

        ''' <summary>Runs the action on every item.</summary>
        <Extension>
        Public Sub ForEach(Of T)(items As IEnumerable(Of T), action As Action(Of T))
            For Each item In items
                action(item)
            Next
        End Sub

        ''' <summary>Inserts the items at index, in order; an index past the end appends them.</summary>
        <Extension>
        Public Sub AddRangeAt(Of T)(collection As ObservableCollection(Of T), items As IEnumerable(Of T), index As Integer)
            Dim position As Integer = Math.Max(0, Math.Min(index, collection.Count))
            For Each item In items.ToList()
                collection.Insert(position, item)
                position += 1
            Next
        End Sub

    End Module

End Namespace
