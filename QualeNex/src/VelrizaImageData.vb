Imports System

''' <summary>
''' Represents VelrizaImage's backend data.
''' </summary>
''' <remarks>The ProvideImageBytes event handler is of signature:
''' (ByVal sender As String, ByVal imageData As VelrizaImageData)
''' Hence, the sender parameter returns a string, the ID of the image that is requesting service
''' while the imageData parameter sets the image data to be returned to that image. 
''' </remarks>
''' <example>
''' Sample usage:
''' <code>
'''	<![CDATA[
'''	<Velriza:VelrizaImageManager ID="VelrizaImageManager1" Runat="server" onprovideimagebytes="VelrizaImageManager1_ProvideImageBytes"></Velriza:VelrizaImageManager>
'''	]]>
''' </code>
''' </example>
''' <example>
''' <code>
''' <![CDATA[
''' Protected Sub VelrizaImageManager1_ProvideImageBytes(ByVal sender As String, ByVal imageData As VelrizaImageData) Handles VelrizaImageManager1.ProvideImageBytes 
'''     If sender = "MyImage1" Then
'''         Here imageData.ImageBytes is set to some image bytes.
'''     End If
''' End Sub
''' ]]>
''' </code>
''' </example>
''' <example>
''' <code>
''' <![CDATA[
''' protected void VelrizaImageManager1_ProvideImageBytes(string sender, VelrizaImageData imageData)
''' {
'''     if (sender == "MyImage1")
'''     {
'''         //Here imageData.ImageBytes is set to some image bytes.        
'''     }
''' }
''' ]]>
''' </code>
''' </example>
<SerializableAttribute()> _
Public NotInheritable Class VelrizaImageData
    ''' <summary>
    ''' Gets a VelrizaImageParameters object that contains all the information a 
    ''' VelrizaImage control is pushing to the ImageManager.
    ''' </summary>
    Public ImageParameters As VelrizaImageParameters
    ''' <summary>
    ''' Gets or sets a boolean value which indicates whether authorization is to be
    ''' allowed to the VelrizaImage control requesting data from the ImageManager.
    ''' </summary>
    Public AuthorizationFailed As Boolean = False
    ''' <summary>
    ''' Gets or sets an array of byte values to be streamed back to the VelrizaImage 
    ''' control
    ''' </summary>
    Public ImageBytes As Byte()
End Class
