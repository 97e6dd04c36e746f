' Base class for data-bound models with change notification, cancellable editing and soft-delete
' state. BeginEdit copies every public instance property that has a public setter into a hashtable
' keyed by name, then marks the object as editing and changed. CancelEdit writes those values
' back, and EndEdit drops the copy. While the copy exists, further BeginEdit calls do nothing and
' CancelEdit has something to restore.
Imports System.ComponentModel
Imports System.Reflection
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.Specialized
Imports System.Runtime.CompilerServices

Public MustInherit Class model_base : Implements INotifyPropertyChanged,
                                                  IEditableObject,
                                                  IDisposable,
                                                  INotifyCollectionChanged,
                                                  Interfaces.IDelete


#Region "Implementation of INotifyPropertyChanged"
    Public Event CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Implements INotifyCollectionChanged.CollectionChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' When no name is passed, CallerMemberName supplies the caller's name; the setters here pass
    ''' NameOf explicitly.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


#End Region
#Region "Properties & Private Variables"
    Dim v_isinEdit As Boolean = False
    <NotMapped()>
    Public Property isinEdit As Boolean
        Get
            Return v_isinEdit
        End Get
        Private Set(value As Boolean)
            If v_isinEdit = value Then Return
            v_isinEdit = value
            NotifyPropertyChanged(NameOf(isinEdit))
        End Set
    End Property

    Private backup_props As Hashtable
    Dim vHasChanges As Boolean = False
#End Region
#Region "IEditableObject"
    ''' <summary>
    ''' GetValue returns the stored reference, so for reference-type values the snapshot holds the
    ''' same object, and changes made inside that object are not undone by CancelEdit.
    ''' </summary>
    Public Overridable Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' A second call while editing keeps the first snapshot.
        If backup_props IsNot Nothing Then Exit Sub
        Dim Currentproperties() As PropertyInfo
        Currentproperties = Me.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        backup_props = New Hashtable(Currentproperties.Length - 1)
        For I = 0 To Currentproperties.Length - 1
            ' GetSetMethod without arguments returns only a public setter, so read-only properties
            ' and isinEdit, whose setter is private, stay out of the snapshot.
            If Currentproperties(I).GetSetMethod IsNot Nothing Then
                Dim backup_value = Currentproperties(I).GetValue(Me, Nothing)
                backup_props.Add(Currentproperties(I).Name, backup_value)
            End If
        Next I
        isinEdit = True
        ' The snapshot is taken before this line. If HasChanges was False, False is saved, then
        ' True is set, and a later CancelEdit writes False back.
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Committing only discards the snapshot, so HasChanges stays True and the next BeginEdit takes
    ''' a fresh copy.
    ''' </summary>
    Public Overridable Sub EndEdit() Implements IEditableObject.EndEdit
        backup_props = Nothing
        isinEdit = False
    End Sub

    <NotMapped()>
    Public Property HasChanges As Boolean
        Get
            Return vHasChanges
        End Get
        Set(value As Boolean)
            vHasChanges = value
            NotifyPropertyChanged(NameOf(HasChanges))
        End Set
    End Property
    Public Overridable Sub CancelEdit() Implements IEditableObject.CancelEdit
        If backup_props Is Nothing Then Exit Sub
        Dim Currentproperties() As PropertyInfo
        Currentproperties = Me.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        For I = 0 To Currentproperties.Length - 1
            If Currentproperties(I).GetSetMethod IsNot Nothing Then
                Dim restore_value = backup_props(Currentproperties(I).Name)
                ' Values go back through each public setter. Setters that compare values skip
                ' unchanged ones, while HasChanges raises PropertyChanged again.
                Currentproperties(I).SetValue(Me, restore_value, Nothing)
            End If
        Next I
        backup_props = Nothing
        isinEdit = False
        ' HasChanges keeps the value restored from the snapshot.
    End Sub
#End Region
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' Nothing is released here. The base only records that disposal happened, for overrides in
    ''' derived classes.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region
#Region "Collections"
    Public _Collections() As INotifyCollectionChanged
    Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Debug.Print("model_base collectionchanged")
    End Sub
#End Region

#Region "IDeleted"
    ''' <summary>
    ''' Assigning the current value raises no event, and DeletedTimeStamp is not touched by this
    ''' setter.
    ''' </summary>
    Public Property Deleted As Boolean Implements Interfaces.IDelete.Deleted
        Get
            Return vDeleted
        End Get
        Set(value As Boolean)
            If vDeleted = value Then Exit Property
            vDeleted = value
            NotifyPropertyChanged(NameOf(Deleted))
        End Set
    End Property
    Private vDeleted As Boolean

    ''' <summary>
    ''' Unlike Deleted, this setter raises PropertyChanged on every assignment.
    ''' </summary>
    Public Property DeletedTimeStamp As Date? Implements Interfaces.IDelete.DeletedTimeStamp
        Get
            Return vDeletedTimeStamp
        End Get
        Set(value As Date?)
            vDeletedTimeStamp = value
            NotifyPropertyChanged(NameOf(DeletedTimeStamp))
        End Set
    End Property
    Private vDeletedTimeStamp As Date?
#End Region

End Class
