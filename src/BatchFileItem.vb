' Holds one file's paths, name, icon, error text and status image; only the status image raises
' change notification, so it alone updates bound views after it is set.
Imports System.ComponentModel
Imports System.Windows.Media

Public Class BatchFileItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _statusImage As ImageSource
    Public Property StatusImage() As ImageSource
        Get
            Return _statusImage
        End Get
        Set(value As ImageSource)
            _statusImage = value
            ' Raised on every set, even when the value is unchanged.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("StatusImage"))
        End Set
    End Property


    Public Property FileName As String

    Public Property FullPath As String

    Public Property OutputFullPath As String

    Public Property ErrorMessage As String

    Public Property IconSource As ImageSource

End Class
