' Image format
Public Enum DisplayImageType
    ''' <summary>
    ''' The members take the values 0 to 3 in order, so reordering them changes their numeric
    ''' values.
    ''' </summary>
    Jpeg
    Png
    Bmp
    Native
End Enum
