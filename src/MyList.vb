''' <summary>
''' Pairs a display name with a whole-number id: list controls show the name through ToString, and
''' ItemData gives the id back.
''' </summary>
Public Class MyList
    Dim mName As String
    Dim mItemData As Integer

    Public Sub New(ByVal Name As String, ByVal ItemData As Integer)
        mName = Name
        mItemData = ItemData
    End Sub

    Public ReadOnly Property ItemData As Integer
        Get
            Return mItemData
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return mName
    End Function
End Class
