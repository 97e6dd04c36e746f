' Stand-in for WPF's ListCollectionView under Mono, which has no WPF: a view over the given list.
Namespace Global.System.Windows.Data
    Public Class ListCollectionView
        Private ReadOnly vList As IList

        Public Sub New(list As IList)
            vList = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return vList.Count
            End Get
        End Property

        Public Function GetItemAt(index As Integer) As Object
            Return vList(index)
        End Function
    End Class
End Namespace
