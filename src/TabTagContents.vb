''' <summary>
''' Plain holder with no checks; negative or zero values are stored exactly as given.
''' </summary>
Public Class TabTagContents

    'Holds reference numbers for icons on a tab. These references
    'include Left and Top locations and Height for each icon

    Private IconLeft As Integer, IconTop As Integer, IconHeight As Integer, IconTabIndex As String

    Public Property Left() As Integer
        Get
            Return IconLeft
        End Get
        Set(ByVal Value As Integer)
            IconLeft = Value
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Return IconTop
        End Get
        Set(ByVal Value As Integer)
            IconTop = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return IconHeight
        End Get
        Set(ByVal Value As Integer)
            IconHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, not a number, and nothing here checks that it holds digits.
    ''' </summary>
    Public Property TIndex() As String
        Get
            Return IconTabIndex
        End Get
        Set(ByVal Value As String)
            IconTabIndex = Value
        End Set
    End Property

End Class
