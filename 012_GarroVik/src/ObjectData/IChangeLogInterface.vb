' Defines change states for an object and lets its primary key be set to a new ID.
Namespace ObjectData
    Public Interface IChangeLogInterface
        Enum enChangeLog
            NotChanged
            ChangedValue
            NewEntry
            DeleteMarker
        End Enum

        Sub setPrimaryKey(ByVal intNewID As Integer)

    End Interface
End Namespace
