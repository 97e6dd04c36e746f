''' <summary>
''' A currency record, reached through IUnitOfWork.Currency.
''' </summary>
Public Class Currency : Inherits model_base
    ''' <summary>
    ''' Id is the Guid key that Repository.Get looks up. Each setter stores its value and then calls
    ''' NotifyPropertyChanged, which the tests observe as PropertyChanged with the property name,
    ''' such as "Code".
    ''' </summary>
    Private vId As Guid
    Public Property Id As Guid
        Get
            Return vId
        End Get
        Set(value As Guid)
            vId = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private vCode As String
    Public Property Code As String
        Get
            Return vCode
        End Get
        Set(value As String)
            vCode = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private vName As String
    Public Property Name As String
        Get
            Return vName
        End Get
        Set(value As String)
            vName = value
            NotifyPropertyChanged()
        End Set
    End Property
End Class
