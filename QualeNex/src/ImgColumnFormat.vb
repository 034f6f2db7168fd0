''' <summary>
''' Holds the settings for one named column: the DisplayImageType its data is shown as, and two byte
''' counts exposed as headerBytesOffset and footerBytesOffset. The class is Serializable and has a
''' parameterless constructor, so an instance can be created empty and then filled through its
''' properties.
''' </summary>
<Serializable()> _
Public Class ImgColumnFormat

    ''' <summary>
    ''' By default the column name is empty, the type is Jpeg, and both byte counts are zero.
    ''' </summary>
    Private colName As String = ""
    Private imType As DisplayImageType = DisplayImageType.Jpeg
    Private offset As Int32 = 0
    Private footer As Int32 = 0

    Sub New()

    End Sub

    ''' <summary>
    ''' Copies the four values as given, with no check that the name is non-empty or that the byte
    ''' counts are non-negative.
    ''' </summary>
    Sub New(ByVal colName As String, ByVal imType As DisplayImageType, ByVal offset As Int32, ByVal footer As Int32)
        Me.colName = colName
        Me.imType = imType
        Me.offset = offset
        Me.footer = footer
    End Sub

    Public Property ColumnName() As String
        Get
            Return colName
        End Get
        Set(ByVal Value As String)
            colName = Value
        End Set
    End Property

    Public Property ColumnImageType() As DisplayImageType
        Get
            Return imType
        End Get
        Set(ByVal Value As DisplayImageType)
            imType = Value
        End Set
    End Property

    Public Property headerBytesOffset() As Int32
        Get
            Return offset
        End Get
        Set(ByVal Value As Int32)
            offset = Value
        End Set
    End Property

    Public Property footerBytesOffset() As Int32
        Get
            Return footer
        End Get
        Set(ByVal Value As Int32)
            footer = Value
        End Set
    End Property

End Class
