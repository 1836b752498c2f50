''' <summary>
''' Holds a display label and an icon name as two independent strings, both given to the constructor
''' and each readable or replaceable afterwards through its own property.
''' </summary>
Public Class clsTaskCBOItem
    ' A simple class to hold a Name of Icon in a CBO
    Private s__Label As String
    Private s__IconName As String

    Public Sub New(s_Label As String, s_IconName As String)
        s__Label = s_Label
        s__IconName = s_IconName
    End Sub
    Public Property DisplayText() As String
        Get
            Return s__Label
        End Get
        Set(value As String)
            s__Label = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing checks or links the two values, so a null or empty name is stored as given.
    ''' </summary>
    Public Property ValueText() As String
        Get
            Return s__IconName
        End Get
        Set(value As String)
            s__IconName = value
        End Set
    End Property

End Class
