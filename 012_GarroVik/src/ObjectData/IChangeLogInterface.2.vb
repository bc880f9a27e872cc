' Change-log states count up from NotChanged = 0, and setPrimaryKey takes a new integer key.
Namespace ObjectData
    Public Interface IChangeLogInterface

        Enum enChangeLog
            NotChanged = 0
            ChangedValue
            NewEntry
            DeleteMarker
        End Enum

        Sub setPrimaryKey(intNewID As Integer)

    End Interface
End Namespace
