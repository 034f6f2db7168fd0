Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI.Page
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

' Implementation of ISite. We will pass in the current 
' container to the ImgMgrSite constructor.

Public Class ImgMgrSite
    Implements ISite

    Private m_curComponent As IComponent
    Private m_curContainer As IContainer
    Private m_bDesignMode As Boolean
    Private m_Name As String

    Public Sub New(ByVal actvCntr As IContainer, ByVal prntCmpnt As IComponent)
        m_curComponent = prntCmpnt
        m_curContainer = actvCntr
        m_bDesignMode = False
        m_Name = Nothing
    End Sub


    ' The Component property returns the component being sited.
    ' Note that classes implementing ISite are generally administered
    ' by their container, so container related methods do not throw 
    ' exceptions if Component is null.
    Public ReadOnly Property Component() As IComponent Implements ISite.Component
        Get
            Return m_curComponent
        End Get
    End Property

    Public ReadOnly Property Container() As IContainer Implements ISite.Container
        Get
            Return m_curContainer
        End Get
    End Property

    Public ReadOnly Property DesignMode() As Boolean Implements ISite.DesignMode
        Get
            Return m_bDesignMode
        End Get
    End Property


    ' Implements a read/write Name property (from ISite) on the class.
    Public Property Name() As String Implements ISite.Name
        Get
            Return m_Name
        End Get

        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ' No services are provided by this site.
    Function GetService(ByVal serviceType As Type) As Object Implements _
        IServiceProvider.GetService
        Return Nothing
    End Function
End Class
