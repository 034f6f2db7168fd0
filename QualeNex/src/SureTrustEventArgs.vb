'
' SureLink control click event arguments.
' This event argument class contains information needed to handle server side part
' of SureLink Click event.
' 
Public Class SureLinkEventArgs
    Inherits EventArgs

    ' Constructor from ToUrl and Redirect properties values.
    Public Sub New(ByVal redirect As Boolean, ByVal toUrl As String)
        ' The arguments come in the order redirect, then toUrl. Both are stored exactly as
        ' given, including a Nothing URL.
        u = toUrl
        rd = redirect
    End Sub

    ' Indicates whether we want the control do the redirect.
    ' If true control will redirect browser to ToUrl.
    ' If false, server code may do any additional logic
    ' and then set ToUrl property if redirect needs to be done
    ' or not do redirect at all.
    Public Property Redirect() As Boolean
        Get
            Return rd
        End Get
        Set(ByVal Value As Boolean)
            ' Both properties are writable, so a handler can change the redirect decision
            ' after the arguments are created.
            rd = Value
        End Set
    End Property

    ' Url where control wants to redirect the browser if Redirect value is true
    Public Property ToUrl() As String
        Get
            Return u
        End Get
        Set(ByVal Value As String)
            ' There is no check here, so an empty, relative or Nothing URL is stored as given.
            u = Value
        End Set
    End Property

    ' Private members storing ToUrl and Redirect values.
    Private u As String
    Private rd As Boolean
End Class 'SureLinkEventArgs

'
' SureButton and SureImageButton controls click event arguments.
' This event argument class contains information needed to handle server side part
' of SureButton and SureImageButton Click event.
' 
Public Class SureButtonEventArgs
    Inherits EventArgs

    ' Constructor
    Public Sub New(ByVal redirect As Boolean, ByVal toUrl As String, ByVal x As Integer, ByVal y As Integer)
        ' The arguments come in the order redirect, toUrl, x, y, unlike the SureLinkEventArgs
        ' constructor, which takes only the first two.
        u = toUrl
        rd = redirect
        ' The coordinates are stored without a range check. Any Integer is accepted, including
        ' negative values.
        xc = x : yc = y
    End Sub 'New

    ' Indicates whether we want the control do the redirect.
    ' If true control will redirect browser to ToUrl.
    ' If false, server code may do any additional logic
    ' and then set ToUrl property if redirect needs to be done
    ' or not do redirect at all.
    Public Property Redirect() As Boolean
        Get
            Return rd
        End Get
        Set(ByVal Value As Boolean)
            rd = Value
        End Set
    End Property

    ' Url where control wants to redirect the browser if Redirect value is true
    Public Property ToUrl() As String
        Get
            Return u
        End Get
        Set(ByVal Value As String)
            u = Value
        End Set
    End Property

    ' X coordinate of the location where button was clicked within image
    ' Only applies to SureImageButton and always sets to 0 for SureButton.
    Public Property X() As Integer
        Get
            Return xc
        End Get
        Set(ByVal Value As Integer)
            ' The X and Y setters likewise accept any Integer and keep no link to the clicked
            ' image.
            xc = Value
        End Set
    End Property

    ' Y coordinate of the location where button was clicked within image
    ' Only applies to SureImageButton and always sets to 0 for SureButton.
    Public Property Y() As Integer
        Get
            Return yc
        End Get
        Set(ByVal Value As Integer)
            yc = Value
        End Set
    End Property

    ' Private members storing ToUrl, X, Y, and Redirect values.
    Private u As String
    Private rd As Boolean
    Private xc As Integer
    Private yc As Integer
End Class 'SureButtonEventArgs
