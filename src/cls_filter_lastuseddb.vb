''' <summary>
''' Filters of the list of recently used databases (items are cls_lastdb): favourites and the rest.
''' </summary>
Public Class cls_filter_lastuseddb

    Public Function PinnedDBs(item As Object) As Boolean
        Dim v_db = TryCast(item, cls_lastdb)
        Return v_db IsNot Nothing AndAlso v_db.pinned
    End Function

    Public Function UnPinnedDBs(item As Object) As Boolean
        Dim v_db = TryCast(item, cls_lastdb)
        Return v_db IsNot Nothing AndAlso Not v_db.pinned
    End Function

End Class
